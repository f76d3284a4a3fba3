-- Sales reports: the report users of BDSvc and the two branches of the branch list (PdvSuc).
-- Each branch's own BDPdv is seeded from reports/branch7NN.sql; the test points PdvSuc_Url at
-- the server that holds it.
USE BDSvc
GO

INSERT INTO usuarios (usuario, rol, estado, rol_Id, soloDatosHoy, usarRangoMinutos, rangoMinutos) VALUES
 ('gerente70', 'gerente', 1, 2, 1, 0, 0),
 ('baja70', 'gerente', 0, 2, 0, 0, 0)
GO

INSERT INTO UsuariosSucursales (usuarioid, usuario, grupo, descripcion, cliente, sucursales, vectorSucursales, tipoSeleccion, su) VALUES
 (1, 'gerente70', '00070', 'GRUPO SETENTA', '000070', 2, '701,702', 0, 0)
GO

USE BDPdv
GO

INSERT INTO PdvSuc (PdvSuc_Cve, PdvSuc_Des, PdvSuc_Url) VALUES
 ('701', 'SUCURSAL CENTRO', ''),
 ('702', 'SUCURSAL NORTE', '')
GO
