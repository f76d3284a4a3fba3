-- BDPdv of the till's day backup BK20240304 for the tests: sales date 2024-03-04, branch 007,
-- one account (folio 100).
USE BDPdv
GO

UPDATE PdvPrm SET PdvPrm_FecVta = '2024-03-04', PdvPrm_Suc = '007'
GO

INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Cta, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva, PdvCta_Fol, PdvCta_StaAbi, PdvCta_Pro, PdvCta_93, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_DscCalc)
VALUES ('21:00', '2024-03-04 21:00:00', '000001', 'A', 50, 8, 100, '1', 5, 0, 50, 8, 0)
GO
