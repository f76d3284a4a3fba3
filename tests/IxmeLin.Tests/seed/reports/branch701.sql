-- Branch 701's BDPdv: a sale day that runs past midnight (2025-03-14 23:30 to 2025-03-15 00:40).
-- Account 701001 closed (cash), 701002 closed (card, one voided line, a courtesy), 701003 open.
USE BDPdv
GO

UPDATE PdvPrm SET PdvPrm_FecVta = '2025-03-14', PdvPrm_FecCie = '2025-03-15', PdvPrm_Suc = '701', PdvPrm_VecLic = '000000000000000000000000000000000000000999' WHERE PdvPrm_Cve = '0001'
GO

INSERT INTO PdvSuc (PdvSuc_Cve, PdvSuc_Des) VALUES ('701', 'SUCURSAL CENTRO')
GO

INSERT INTO PdvTpo (PdvTpo_Cve, PdvTpo_Des) VALUES (1, 'COMEDOR'), (2, 'PARA LLEVAR')
GO

INSERT INTO PdvPlu (PdvPlu_Cve, PdvPlu_NomL, PdvPlu_NomC, PdvPlu_Pre1, PdvPlu_TabIva, PdvPlu_Vec) VALUES
 ('1', 'BEBIDAS', 'BEBIDAS', 0, '0', '0'),
 ('2', 'ALIMENTOS', 'ALIMENTOS', 0, '0', '0'),
 ('11001', 'REFRESCO DE COLA', 'COLA', 29.00, '1', '0'),
 ('21001', 'ORDEN DE TACOS', 'TACOS', 116.00, '1', '0'),
 ('91001', 'EFECTIVO', 'EFECTIVO', 0, '0', '0'),
 ('93001', 'TARJETA', 'TARJETA', 0, '0', '0'),
 ('94001', 'CORTESIA', 'CORTESIA', 0, '0', '0')
GO

INSERT INTO PdvEmp (PdvEmp_Cve, PdvEmp_NomL, PdvEmp_NomC) VALUES ('7011', 'MESERO CENTRO', 'MESERO')
GO

INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des, PdvPos_Loc) VALUES ('01', 'CAJA CENTRO', '1')
GO

INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva, PdvCta_Loc, PdvCta_Hrc, PdvCta_StaAbi, PdvCta_Tip, PdvCta_Fwd, PdvCta_StaEsEfe, PdvCta_FolTxt) VALUES
 ('23:30', '2025-03-14 23:30', '01', '701001', 2, 1, '7011', '1', 150.00, 24.00, '1', '23:55', '1', 1, '0', '0', '000001'),
 ('00:15', '2025-03-15 00:15', '01', '701002', 3, 2, '7011', '1', 200.00, 32.00, '1', '00:30', '1', 1, '0', '0', '000002'),
 ('00:40', '2025-03-15 00:40', '01', '701003', 1, 3, '7011', '1', 25.00, 4.00, '1', '', '0', 2, '0', '0', '')
GO

INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Vod, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Loc, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_StaAbi, PdvCdx_Fwd, PdvCdx_Ord) VALUES
 (1, '23:30', '2025-03-14 23:30', '01', '701001', 1, 2, 25.00, 50.00, '.', '11001', 8.00, '7011', '1', 'REFRESCO DE COLA', 'COLA', '1', '0', '1'),
 (1, '23:31', '2025-03-14 23:31', '01', '701001', 1, 1, 100.00, 100.00, '.', '21001', 16.00, '7011', '1', 'ORDEN DE TACOS', 'TACOS', '1', '0', '1'),
 (2, '00:15', '2025-03-15 00:15', '01', '701002', 2, 2, 100.00, 200.00, '.', '21001', 32.00, '7011', '1', 'ORDEN DE TACOS', 'TACOS', '1', '0', '1'),
 (2, '00:16', '2025-03-15 00:16', '01', '701002', 2, 1, 25.00, 25.00, 'V', '11001', 4.00, '7011', '1', 'REFRESCO DE COLA', 'COLA', '1', '0', '1'),
 (3, '00:40', '2025-03-15 00:40', '01', '701003', 3, 1, 25.00, 25.00, '.', '11001', 4.00, '7011', '1', 'REFRESCO DE COLA', 'COLA', '0', '0', '1')
GO

INSERT INTO PdvPag (PdvPag_Ptr, PdvPag_Hor, PdvPag_Fec, PdvPag_Pos, PdvPag_Cta, PdvPag_Not, PdvPag_Abr, PdvPag_Loc, PdvPag_Plu, PdvPag_NomL, PdvPag_NomC, PdvPag_Imp) VALUES
 (1, '23:55', '2025-03-14 23:55', '01', '701001', 1, '7011', '1', '91001', 'EFECTIVO', 'EFECTIVO', 174.00),
 (2, '00:30', '2025-03-15 00:30', '01', '701002', 2, '7011', '1', '93001', 'TARJETA', 'TARJETA', 200.00),
 (2, '00:30', '2025-03-15 00:30', '01', '701002', 2, '7011', '1', '94001', 'CORTESIA', 'CORTESIA', 32.00)
GO
