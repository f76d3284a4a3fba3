-- Database: BDVip
-- Reward cards as far as the back end uses them: only the tables and columns that the code
-- names. No seed data.

CREATE DATABASE BDVip
GO

USE BDVip
GO

-- Reward-card holders; VipCli_Cve is the card number.
CREATE TABLE VipCli (
    VipCli_Cve varchar(30) NOT NULL PRIMARY KEY,
    VipCli_Cat varchar(10) NULL,
    VipCli_Nom varchar(100) NULL,
    VipCli_Dom varchar(100) NULL,
    VipCli_Col varchar(60) NULL,
    VipCli_Cp varchar(10) NULL,
    VipCli_Ciu varchar(60) NULL,
    VipCli_Edo varchar(60) NULL,
    VipCli_Tel varchar(20) NULL,
    VipCli_Cel varchar(20) NULL,
    VipCli_Ema varchar(100) NULL,
    VipCli_Gpo char(3) NULL,
    VipCli_Sex varchar(1) NULL,
    VipCli_EdoCiv varchar(1) NULL,
    VipCli_FecNac datetime NULL,
    VipCli_FecAlt datetime NULL,
    VipCli_Vec varchar(100) NULL
)
GO

-- Reward-card movements: Car = points earned, Abo = points redeemed.
CREATE TABLE VipCdx (
    VipCdx_Con int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    VipCdx_Cve varchar(30) NOT NULL,
    VipCdx_Fec datetime NULL,
    VipCdx_Suc char(3) NULL,
    VipCdx_Cta varchar(10) NULL,
    VipCdx_Caj varchar(10) NULL,
    VipCdx_Fol varchar(30) NULL,
    VipCdx_Car decimal(18,4) NOT NULL DEFAULT 0,
    VipCdx_Abo decimal(18,4) NOT NULL DEFAULT 0,
    VipCdx_StaMan char(1) NULL DEFAULT '1'
)
GO
