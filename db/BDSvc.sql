-- Database: BDSvc
-- Report users of the web service as far as the back end uses them: only the tables and columns
-- that the code names. No seed data.

CREATE DATABASE BDSvc
GO

USE BDSvc
GO

CREATE TABLE usuarios (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    usuario varchar(50) NOT NULL,
    rol varchar(20) NULL,
    estado int NOT NULL DEFAULT 0,
    rol_Id int NOT NULL DEFAULT 0,
    ultimoIpaddr varchar(50) NULL,
    ultimoAcceso datetime NULL,
    soloDatosHoy int NOT NULL DEFAULT 0,
    usarRangoMinutos int NOT NULL DEFAULT 0,
    rangoMinutos int NOT NULL DEFAULT 0
)
GO

-- Branch groups a user may see, read by position: 3 grupo (5 digits, e.g. '00042'),
-- 4 descripcion, 7 vectorSucursales (comma list of branch numbers); su = 1 for a superuser.
CREATE TABLE UsuariosSucursales (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    usuarioid int NOT NULL DEFAULT 0,
    usuario varchar(50) NOT NULL,
    grupo char(5) NOT NULL,
    descripcion varchar(256) NULL,
    cliente varchar(6) NULL,
    sucursales int NOT NULL DEFAULT 0,
    vectorSucursales varchar(2048) NULL,
    tipoSeleccion int NOT NULL DEFAULT 0,
    grupo2 varchar(5) NULL,
    su int NOT NULL DEFAULT 0
)
GO
