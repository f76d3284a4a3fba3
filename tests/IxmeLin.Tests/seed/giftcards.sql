-- Gift cards, reward cards, redeeming and the app's data: a loaded gift card (710005), an open
-- account 710001 of one note (2 x 50.00 + 16.00 tax) to redeem it against, the percentage table
-- of the reward details, the cashier and terminal of the gift card sales, and the app's rows
-- that the service deletes. The sales date is set only
-- when no other seed set it; the tests read it back.
USE BDCer
GO

INSERT INTO CerCer (CerCer_Cve, CerCer_Nom, CerCer_Ema, CerCer_FecAlt, CerCer_Gpo) VALUES
 ('710005', 'CLIENTE SETENTA Y UNO', 'cliente71@example.com', '2024-03-01', '001')
GO

INSERT INTO CerCdx (CerCdx_Cve, CerCdx_Fec, CerCdx_Suc, CerCdx_Car, CerCdx_Abo, CerCdx_StaMan) VALUES
 ('710005', '2024-03-01 10:00', '001', 500, 0, '1')
GO

USE BDPdv
GO

UPDATE PdvPrm SET PdvPrm_FecVta = '2024-03-05' WHERE PdvPrm_FecVta IS NULL
GO

INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Sub, PdvCta_Iva,
 PdvCta_Fol, PdvCta_Sta, PdvCta_StaAbi, PdvCta_Nota, PdvCta_StaWeb) VALUES
 ('13:05', '2024-03-05', '71', '710001', 2, 1, '71', 100, 16, 0, '0', '0', '1', 0)
GO

INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub,
 PdvCdx_Vod, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_StaAbi, PdvCdx_TabIva, PdvCdx_SubCalc, PdvCdx_IvaCalc)
SELECT PdvCta_Con, '13:05', PdvCta_Fec, '71', '710001', 1, 2, 50, 100, '.', '20001', 16, '71', 'HAMBURGUESA SENCILLA', 'HAMBURGUESA', '0', '1', 100, 16
FROM PdvCta WHERE PdvCta_Cta = '710001'
GO

INSERT INTO PdvPor (PdvPor_Cve, PdvPor_Por) VALUES (71, 10)
GO

-- The cashier and terminal that a gift card sale is posted with.
INSERT INTO PdvEmp (PdvEmp_Cve, PdvEmp_NomL, PdvEmp_NomC, PdvEmp_Cla) VALUES ('71', 'CAJERO SETENTA Y UNO', 'CAJERO 71', '8')
GO

INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des, PdvPos_Loc) VALUES ('71', 'CAJA 71', '1')
GO

USE BDApp
GO

INSERT INTO users (email) VALUES ('app71@example.com')
GO

INSERT INTO giftcard (card_number) VALUES ('710009')
GO

INSERT INTO rewards_card (card_number) VALUES ('710019')
GO
