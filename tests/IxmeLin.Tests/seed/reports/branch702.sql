-- Branch 702's BDPdv: one closed account of the same sale day, paid in cash.
USE BDPdv
GO

UPDATE PdvPrm SET PdvPrm_FecVta = '2025-03-14', PdvPrm_FecCie = '2025-03-15', PdvPrm_Suc = '702', PdvPrm_VecLic = '000000000000000000000000000000000000000999' WHERE PdvPrm_Cve = '0001'
GO

INSERT INTO PdvSuc (PdvSuc_Cve, PdvSuc_Des) VALUES ('702', 'SUCURSAL NORTE')
GO

INSERT INTO PdvTpo (PdvTpo_Cve, PdvTpo_Des) VALUES (1, 'COMEDOR'), (2, 'PARA LLEVAR')
GO

INSERT INTO PdvPlu (PdvPlu_Cve, PdvPlu_NomL, PdvPlu_NomC, PdvPlu_Pre1, PdvPlu_TabIva, PdvPlu_Vec) VALUES
 ('1', 'BEBIDAS', 'BEBIDAS', 0, '0', '0'),
 ('11001', 'REFRESCO DE COLA', 'COLA', 29.00, '1', '0'),
 ('91001', 'EFECTIVO', 'EFECTIVO', 0, '0', '0')
GO

INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva, PdvCta_Loc, PdvCta_Hrc, PdvCta_StaAbi, PdvCta_Tip, PdvCta_Fwd, PdvCta_StaEsEfe, PdvCta_FolTxt) VALUES
 ('22:00', '2025-03-14 22:00', '01', '702001', 4, 1, '7021', '1', 100.00, 16.00, '1', '22:30', '1', 1, '0', '0', '000001')
GO

INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Vod, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Loc, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_StaAbi, PdvCdx_Fwd, PdvCdx_Ord) VALUES
 (1, '22:00', '2025-03-14 22:00', '01', '702001', 1, 4, 25.00, 100.00, '.', '11001', 16.00, '7021', '1', 'REFRESCO DE COLA', 'COLA', '1', '0', '1')
GO

INSERT INTO PdvPag (PdvPag_Ptr, PdvPag_Hor, PdvPag_Fec, PdvPag_Pos, PdvPag_Cta, PdvPag_Not, PdvPag_Abr, PdvPag_Loc, PdvPag_Plu, PdvPag_NomL, PdvPag_NomC, PdvPag_Imp) VALUES
 (1, '22:30', '2025-03-14 22:30', '01', '702001', 1, '7021', '1', '91001', 'EFECTIVO', 'EFECTIVO', 116.00)
GO
