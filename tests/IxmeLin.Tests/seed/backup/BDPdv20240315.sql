-- The till's database as the backup of 15 March 2024 (BK20240315.zip) holds it, for the ticket
-- lookup's tests, which load it after db/BDPdv.sql into a stand-in of their own and zip its file.
-- Note folio 912002: two products with a discount, a card payment, no customer; that day's
-- exchange rate.
USE BDPdv
GO

UPDATE PdvPrm SET PdvPrm_Tca = 17.25 WHERE PdvPrm_Cve = '0001'
GO

DECLARE @ptr int
INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva,
    PdvCta_Cre, PdvCta_Cam, PdvCta_Caj, PdvCta_Fol, PdvCta_Loc, PdvCta_Sta, PdvCta_StaAbi, PdvCta_92, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_DscCalc)
VALUES ('20:10', '2024-03-15T20:10:00', '02', '000417', 3, 1, 'T05', '8', 143.90, 22.98, 0, 0, 'T02', 912002, '1', '1', '1', 156.88, 143.90, 22.98, 10.00)
SET @ptr = SCOPE_IDENTITY()
INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_StaEnv, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Vod, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Ord, PdvCdx_Loc, PdvCdx_NomL) VALUES
 (@ptr, '19:30', '2024-03-15T19:30:00', '02', '000417', 1, 's', 1, 89.90, 89.90, '.', '20001', 14.38, 'T05', 'T05', '1', 'HAMBURGUESA SENCILLA'),
 (@ptr, '19:31', '2024-03-15T19:31:00', '02', '000417', 1, 's', 3, 18.00, 54.00, '.', '10002', 8.64, 'T05', 'T05', '1', 'AGUA NATURAL 600 ML')
INSERT INTO PdvPag (PdvPag_Ptr, PdvPag_Hor, PdvPag_Fec, PdvPag_Pos, PdvPag_Cta, PdvPag_Not, PdvPag_StaEnv, PdvPag_Abr, PdvPag_Ord, PdvPag_Loc, PdvPag_Plu, PdvPag_NomL, PdvPag_NomC, PdvPag_Imp, PdvPag_Pro, PdvPag_Tca, PdvPag_Nota, PdvPag_Ext)
VALUES (@ptr, '20:10', '2024-03-15T20:10:00', '02', '000417', 1, 's', 'T05', 'T02', '1', '92001', 'TARJETA', 'TARJETA', 156.88, 0, 1, '1', '-156.88')
GO
