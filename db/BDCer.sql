-- Database: BDCer
-- Gift cards (certificates) as far as the back end uses them: only the tables and columns that
-- the code names. No seed data.

CREATE DATABASE BDCer
GO

USE BDCer
GO

-- Gift cards; CerCer_Cve is the card number, CerCer_Nip its PIN.
CREATE TABLE CerCer (
    CerCer_Cve varchar(30) NOT NULL PRIMARY KEY,
    CerCer_Nom varchar(100) NULL,
    CerCer_Ema varchar(100) NULL,
    CerCer_Nip varchar(100) NULL,
    CerCer_FecAlt datetime NULL,
    CerCer_Gpo char(3) NULL
)
GO

-- Gift-card movements: Car = money loaded, Abo = money spent.
CREATE TABLE CerCdx (
    CerCdx_Con int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CerCdx_Cve varchar(30) NOT NULL,
    CerCdx_Fec datetime NULL,
    CerCdx_Suc char(3) NULL,
    CerCdx_Cta varchar(10) NULL,
    CerCdx_Caj varchar(10) NULL,
    CerCdx_Fol varchar(30) NULL,
    CerCdx_Car decimal(18,4) NOT NULL DEFAULT 0,
    CerCdx_Abo decimal(18,4) NOT NULL DEFAULT 0,
    CerCdx_StaMan char(1) NULL DEFAULT '1'
)
GO
