-- Waiters, a tablet terminal, accounts and account lines (BDPdv) for the employees, servers and
-- accounts routes' tests. Keys 91xx / 9101xx belong to this seed.
USE BDPdv
GO

-- 9101 on shift, may use terminals 1-10; 9102 off shift; 9103 (role 9) and 9104 (role 1) use the
-- tablet API.
INSERT INTO PdvEmp (PdvEmp_Cve, PdvEmp_NomL, PdvEmp_NomC, PdvEmp_Aut, PdvEmp_Cla, PdvEmp_Psw, PdvEmp_Email, PdvEmp_Sta, PdvEmp_Turno, PdvEmp_Vec, PdvEmp_VecEmpPos, PdvEmp_MaxCta) VALUES
 ('9101', 'MESERO UNO', 'MESERO1', '1', '8', '1111', 'uno@example.com', '0', '1', '0', '0000000000', 5),
 ('9102', 'MESERO DOS', 'MESERO2', '1', '8', '2222', 'dos@example.com', '0', '0', '0', '0000000000', 5),
 ('9103', 'GERENTE TRES', 'GERENTE3', '9', '8', '3333', 'tres@example.com', '0', '1', '0', '0000000000', 9),
 ('9104', 'MESERO CUATRO', 'MESERO4', '1', '8', '4444', 'cuatro@example.com', '0', '1', '0', '0000000000', 5)
GO

INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des, PdvPos_Sta, PdvPos_Tpo, PdvPos_Vec, PdvPos_Loc, PdvPos_TabIni) VALUES
 ('91', 'TABLETA 91', '0', 2, '0000000000000000000000000000000000000000000000000000000000000000000000010000000000000000000000000000', '1', '001')
GO

INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva, PdvCta_Loc, PdvCta_Sta, PdvCta_NomCta, PdvCta_TipVxt, PdvCta_StaAbi, PdvCta_NumImp, PdvCta_Dia, PdvCta_Tip, PdvCta_Hom) VALUES
 ('13:05', '2025-03-01 13:05:00', '01', '910001', 4, 1, '9101', '5', 43.5, 6.96, '1', '0', 'MESA 1', '0', '0', 0, 1, 1, 1),
 ('13:20', '2025-03-01 13:20:00', '01', '910002', 2, 1, '9101', '5', 0, 0, '1', '0', 'MESA 2', '0', '0', 2, 1, 1, 1),
 ('12:00', '2025-03-01 12:00:00', '01', '910003', 1, 1, '9102', '5', 0, 0, '1', '1', 'MESA 3', '0', '1', 0, 1, 1, 1)
GO

INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_StaEnv, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Ord, PdvCdx_Loc, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_StaAbi, PdvCdx_NumVen)
SELECT PdvCta_Con, '13:06', '2025-03-01 13:06:00', '01', '910001', 1, '1', 1, 25.5, 25.5, '10001', 4.08, '9101', '9101', '1', 'REFRESCO DE COLA 355 ML', 'REFRESCO COLA', '0', '9101' FROM PdvCta WHERE PdvCta_Cta = '910001'
GO
INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_StaEnv, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Ord, PdvCdx_Loc, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_StaAbi, PdvCdx_NumVen)
SELECT PdvCta_Con, '13:07', '2025-03-01 13:07:00', '01', '910001', 1, '1', 1, 18, 18, '10002', 2.88, '9101', '9101', '1', 'AGUA NATURAL 600 ML', 'AGUA', '0', '9101' FROM PdvCta WHERE PdvCta_Cta = '910001'
GO
