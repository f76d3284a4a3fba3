-- Database: BDWeb
-- A branch's tickets as the invoicing reads them: only the tables, columns and views that the
-- code names. WebCta is read by position (SELECT *), so its column order is fixed. No seed data.

CREATE DATABASE BDWeb
GO

USE BDWeb
GO

CREATE TABLE WebCta (
    WebCta_Ptr int NOT NULL DEFAULT 0,
    WebCta_Fol char(6) NOT NULL PRIMARY KEY,
    WebCta_Fec datetime NULL,
    WebCta_Sum decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_Dsc decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_Sub decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_Iva decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_Tot decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_Pro decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_P09 nvarchar(50) NULL,
    WebCta_Sub2 decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_Dsc2 decimal(18,4) NOT NULL DEFAULT 0,
    WebCta_P12 nvarchar(50) NULL,
    WebCta_MetPag nvarchar(60) NULL,
    WebCta_P14 nvarchar(50) NULL,
    WebCta_Loc char(1) NULL DEFAULT '1'
)
GO

-- Ticket lines.
CREATE TABLE WebCdx (
    WebCdx_Fol char(6) NOT NULL,
    WebCdx_Reg int NOT NULL DEFAULT 0,
    WebCdx_Plu char(5) NULL,
    WebCdx_Des nvarchar(100) NULL,
    WebCdx_Can decimal(18,4) NOT NULL DEFAULT 0,
    WebCdx_UniNet decimal(18,4) NOT NULL DEFAULT 0,
    WebCdx_Und nvarchar(20) NULL,
    WebCdx_Car nvarchar(20) NULL,
    WebCdx_StaSku char(1) NULL DEFAULT '1',
    WebCdx_CveSat nvarchar(10) NULL,
    WebCdx_UniSat nvarchar(10) NULL,
    WebCdx_TabIva char(1) NULL DEFAULT '0',
    WebCdx_CveSatDes nvarchar(250) NULL,
    WebCdx_UniSatDes nvarchar(250) NULL,
    WebCdx_PorcIva decimal(18,4) NOT NULL DEFAULT 0,
    WebCdx_Sku nvarchar(20) NULL,
    WebCdx_Uni2 decimal(18,4) NOT NULL DEFAULT 0,
    WebCdx_Dsc2 decimal(18,4) NOT NULL DEFAULT 0
)
GO

-- Ticket payments; payment keys starting with 94 are discounts and courtesies.
CREATE TABLE WebPag (
    WebPag_Fol char(6) NOT NULL,
    WebPag_Reg int NOT NULL DEFAULT 0,
    WebPag_Plu char(5) NULL,
    WebPag_Des nvarchar(100) NULL,
    WebPag_Imp decimal(18,4) NOT NULL DEFAULT 0
)
GO

-- Ticket totals (one row per ticket).
CREATE VIEW vwCta AS
SELECT WebCta_Fol AS aFol,
       WebCta_Sub AS aNet,
       WebCta_Iva AS aIva
  FROM WebCta
GO

CREATE VIEW vwCdx AS
SELECT WebCdx_Fol AS aFol,
       WebCdx_Reg AS aReg,
       WebCdx_Plu AS aPlu,
       WebCdx_Des AS aDes,
       WebCdx_Can AS aCan,
       WebCdx_UniNet AS aUniNet,
       WebCdx_Und AS aUnd,
       WebCdx_Car AS aCar,
       WebCdx_StaSku AS aStaSku,
       WebCdx_CveSat AS aCveSat,
       WebCdx_UniSat AS aUniSat,
       WebCdx_TabIva AS aTabIva,
       WebCdx_CveSatDes AS aCveSatDes,
       WebCdx_UniSatDes AS aUniSatDes,
       WebCdx_PorcIva AS aPorcIva,
       WebCdx_Sku AS aSku,
       WebCdx_Uni2 AS aUni2,
       WebCdx_Dsc2 AS aDsc2
  FROM WebCdx
GO

CREATE VIEW vwDsc AS
SELECT WebPag_Fol AS aFol,
       WebPag_Reg AS aReg,
       WebPag_Plu AS aPlu,
       WebPag_Des AS aDes,
       WebPag_Imp AS aImp
  FROM WebPag
 WHERE WebPag_Plu LIKE '94%'
GO

CREATE VIEW vwPag AS
SELECT WebPag_Fol AS aFol,
       WebPag_Reg AS aReg,
       WebPag_Plu AS aPlu,
       WebPag_Des AS aDes,
       WebPag_Imp AS aImp
  FROM WebPag
 WHERE WebPag_Plu NOT LIKE '94%'
GO
