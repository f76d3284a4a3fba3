-- Ticket lookup (tickets/{folio}) of the web service's tests: branch 101 and today's note,
-- folio 912001 of account 912001: two products and a voided one, a cash payment, a customer.
-- A past day's note is in backup/BDPdv20240315.sql, the database of that day's backup.
USE BDPdv
GO

INSERT INTO PdvSuc (PdvSuc_Cve, PdvSuc_Des, PdvSuc_Url) VALUES ('101', 'SUCURSAL CENTRO', '')
GO

INSERT INTO PdvCli (PdvCli_Cve, PdvCli_Nom, PdvCli_Dom, PdvCli_Col, PdvCli_Ciu, PdvCli_Cp, PdvCli_Email, PdvCli_Tel, PdvCli_Cel)
VALUES ('TK01', 'ANA LOPEZ RUIZ', 'AV. JUAREZ 10', 'CENTRO', 'PUEBLA', '72000', 'ana@example.com', '2221234567', '2227654321')
GO

DECLARE @ptr int
INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Cli, PdvCta_Sub, PdvCta_Iva,
    PdvCta_Cre, PdvCta_Cam, PdvCta_Caj, PdvCta_Fol, PdvCta_Loc, PdvCta_Sta, PdvCta_StaAbi, PdvCta_91, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_DscCalc)
VALUES ('13:45', GETDATE(), '01', '912001', 2, 1, 'T01', '8', 'TK01', 140.90, 22.54, 0, 36.56, 'T02', 912001, '1', '1', '1', 163.44, 140.90, 22.54, 0)
SET @ptr = SCOPE_IDENTITY()
INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_StaEnv, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Vod, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Ord, PdvCdx_Loc, PdvCdx_NomL) VALUES
 (@ptr, '13:05', GETDATE(), '01', '912001', 1, 's', 2, 25.50, 51.00, '.', '10001', 8.16, 'T01', 'T01', '1', 'REFRESCO DE COLA 355 ML'),
 (@ptr, '13:05', GETDATE(), '01', '912001', 1, 's', 1, 18.00, 18.00, 'V', '10002', 2.88, 'T01', 'T01', '1', 'AGUA NATURAL 600 ML'),
 (@ptr, '13:06', GETDATE(), '01', '912001', 1, 's', 1, 89.90, 89.90, '.', '20001', 14.38, 'T01', 'T01', '1', 'HAMBURGUESA SENCILLA')
INSERT INTO PdvPag (PdvPag_Ptr, PdvPag_Hor, PdvPag_Fec, PdvPag_Pos, PdvPag_Cta, PdvPag_Not, PdvPag_StaEnv, PdvPag_Abr, PdvPag_Ord, PdvPag_Loc, PdvPag_Plu, PdvPag_NomL, PdvPag_NomC, PdvPag_Imp, PdvPag_Pro, PdvPag_Tca, PdvPag_Nota, PdvPag_Ext)
VALUES (@ptr, '13:45', GETDATE(), '01', '912001', 1, 's', 'T01', 'T02', '1', '91001', 'EFECTIVO', 'EFECTIVO', 200.00, 0, 1, '1', '-200.00')
GO
