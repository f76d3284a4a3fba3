-- Waiter, cashier, a tablet-API server and its terminal, and accounts (BDPdv)
-- for the order routes' tests. Keys 93xx / 930xxx belong to this seed. The orders' payments
-- use products 91093 and 92093 (the digit after the leading 9 is the form of payment,
-- PdvCta_91..99), which the catalogue does not hold.
USE BDPdv
GO

-- 9301 takes orders (class 5), 9302 takes payments, 9303 is a server of the tablet API.
INSERT INTO PdvEmp (PdvEmp_Cve, PdvEmp_NomL, PdvEmp_NomC, PdvEmp_Aut, PdvEmp_Cla, PdvEmp_Psw, PdvEmp_Sta, PdvEmp_Turno, PdvEmp_Vec, PdvEmp_VecEmpPos, PdvEmp_MaxCta) VALUES
 ('9301', 'MESERO WEB', 'MESERO W', '1', '5', '3010', '0', '1', '0', '0000000000', 5),
 ('9302', 'CAJERO WEB', 'CAJERO W', '1', '8', '3020', '0', '1', '0', '0000000000', 5),
 ('9303', 'SERVIDOR API', 'SERV API', '1', '8', '3030', '0', '1', '0', '0000000000', 5)
GO

INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des, PdvPos_Sta, PdvPos_Tpo, PdvPos_Vec, PdvPos_Loc, PdvPos_TabIni) VALUES
 ('93', 'TABLETA 93', '0', 2, '0000000000000000000000000000000000000000000000000000000000000000000000010000000000000000000000000000', '2', '001')
GO

-- 930001 is open (StaAbi '0') with one line, 930002 is closed.
INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Sub, PdvCta_Iva, PdvCta_Loc, PdvCta_Sta, PdvCta_NomCta, PdvCta_TipVxt, PdvCta_StaAbi, PdvCta_Dia, PdvCta_Tip, PdvCta_Hom) VALUES
 ('14:00', '2025-03-02 14:00:00', '01', '930001', 2, 1, '9301', '5', 0, 0, '1', '0', 'MESA 93', '1', '0', 2, 1, 1),
 ('14:10', '2025-03-02 14:10:00', '01', '930002', 1, 1, '9301', '5', 0, 0, '1', '1', 'MESA 94', '1', '1', 2, 1, 1)
GO

INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_StaEnv, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Ord, PdvCdx_Loc, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_StaAbi)
SELECT PdvCta_Con, '14:01', '2025-03-02 14:01:00', '01', '930001', 1, 's', 1, 18, 18, '10002', 2.88, '9301', '9301', '1', 'AGUA NATURAL 600 ML', 'AGUA', '0' FROM PdvCta WHERE PdvCta_Cta = '930001'
GO
