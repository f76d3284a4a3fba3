-- Accounts of BDPdv for the ticket-code tools' tests: sales date 2024-03-05, branch 007, two
-- accounts; the first (folio 101, the ticket 000101 of BDWeb) has two products and one payment.
USE BDPdv
GO

UPDATE PdvPrm SET PdvPrm_FecVta = '2024-03-05', PdvPrm_Suc = '007'
GO

INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Cta, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva, PdvCta_Fol, PdvCta_StaAbi, PdvCta_Pro, PdvCta_93, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_DscCalc)
VALUES ('13:20', '2024-03-05 13:20:00', '000001', 'A', 100, 16, 101, '1', 10, 0, 100, 16, 0)
INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Cta, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva, PdvCta_Fol, PdvCta_StaAbi, PdvCta_Pro, PdvCta_93, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_DscCalc)
VALUES ('15:00', '2024-03-05 15:00:00', '000002', 'B', 200, 32, 104, '0', 0, 212, 200, 32, 20)
GO

INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Fec, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Plu, PdvCdx_NomL) VALUES (1, '2024-03-05 13:20:00', 2, 25, 50, '00010', 'Cafe americano')
INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Fec, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Plu, PdvCdx_NomL) VALUES (1, '2024-03-05 13:20:00', 2, 25, 50, '00020', 'Pan dulce')
INSERT INTO PdvPag (PdvPag_Ptr, PdvPag_Fec, PdvPag_Plu, PdvPag_NomL, PdvPag_Imp, PdvPag_Pro) VALUES (1, '2024-03-05 13:20:00', '00001', 'Efectivo', 116, 10)
GO
