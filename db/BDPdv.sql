-- Database: BDPdv
-- The till's database, as far as the back end uses it: only the tables, columns, views and
-- procedures that the code names, in the column order that its SELECT * readers expect.
-- Columns named <Table>_Pnn only hold a place so that later columns keep the ordinals the code
-- reads (nn = 0-based ordinal). No seed data except the single parameters row '0001'.

CREATE DATABASE BDPdv
GO

USE BDPdv
GO

CREATE TABLE PdvPrm (
    PdvPrm_Cve char(4) NOT NULL PRIMARY KEY,
    PdvPrm_Tca decimal(18,4) NULL DEFAULT 1,
    PdvPrm_Iva decimal(18,4) NULL DEFAULT 16,
    PdvPrm_VecPdv varchar(250) NULL DEFAULT '0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000',
    PdvPrm_Version nvarchar(20) NULL,
    PdvPrm_Pac int NULL DEFAULT 0,
    PdvPrm_VecLic varchar(100) NULL,
    PdvPrm_SvrAnv nvarchar(100) NULL,
    PdvPrm_FecVta datetime NULL,
    PdvPrm_HorCie char(5) NULL DEFAULT '06:00',
    PdvPrm_FecCie datetime NULL,
    PdvPrm_VecSup varchar(20) NULL DEFAULT '11100044',
    PdvPrm_PunReq int NULL DEFAULT 0,
    PdvPrm_MetCanjPun int NULL DEFAULT 0,
    PdvPrm_MetAcumPun int NULL DEFAULT 0,
    PdvPrm_NomCom nvarchar(100) NULL,
    PdvPrm_FolCta int NOT NULL DEFAULT 0,
    PdvPrm_FolCmd int NOT NULL DEFAULT 0,
    PdvPrm_P18 nvarchar(50) NULL,
    PdvPrm_P19 nvarchar(50) NULL,
    PdvPrm_P20 nvarchar(50) NULL,
    PdvPrm_P21 nvarchar(50) NULL,
    PdvPrm_P22 nvarchar(50) NULL,
    PdvPrm_P23 nvarchar(50) NULL,
    PdvPrm_P24 nvarchar(50) NULL,
    PdvPrm_P25 nvarchar(50) NULL,
    PdvPrm_P26 nvarchar(50) NULL,
    PdvPrm_P27 nvarchar(50) NULL,
    PdvPrm_P28 nvarchar(50) NULL,
    PdvPrm_P29 nvarchar(50) NULL,
    PdvPrm_P30 nvarchar(50) NULL,
    PdvPrm_P31 nvarchar(50) NULL,
    PdvPrm_P32 nvarchar(50) NULL,
    PdvPrm_P33 nvarchar(50) NULL,
    PdvPrm_Suc char(3) NULL DEFAULT '000',
    PdvPrm_P35 nvarchar(50) NULL,
    PdvPrm_P36 nvarchar(50) NULL,
    PdvPrm_P37 nvarchar(50) NULL,
    PdvPrm_P38 nvarchar(50) NULL,
    PdvPrm_P39 nvarchar(50) NULL,
    PdvPrm_P40 nvarchar(50) NULL,
    PdvPrm_P41 nvarchar(50) NULL,
    PdvPrm_P42 nvarchar(50) NULL,
    PdvPrm_P43 nvarchar(50) NULL,
    PdvPrm_P44 nvarchar(50) NULL,
    PdvPrm_P45 nvarchar(50) NULL,
    PdvPrm_P46 nvarchar(50) NULL,
    PdvPrm_P47 nvarchar(50) NULL,
    PdvPrm_P48 nvarchar(50) NULL,
    PdvPrm_P49 nvarchar(50) NULL,
    PdvPrm_P50 nvarchar(50) NULL,
    PdvPrm_P51 nvarchar(50) NULL,
    PdvPrm_P52 nvarchar(50) NULL,
    PdvPrm_P53 nvarchar(50) NULL,
    PdvPrm_P54 nvarchar(50) NULL,
    PdvPrm_P55 nvarchar(50) NULL,
    PdvPrm_P56 nvarchar(50) NULL,
    PdvPrm_P57 nvarchar(50) NULL,
    PdvPrm_P58 nvarchar(50) NULL,
    PdvPrm_P59 nvarchar(50) NULL,
    PdvPrm_P60 nvarchar(50) NULL,
    PdvPrm_P61 nvarchar(50) NULL,
    PdvPrm_P62 nvarchar(50) NULL,
    PdvPrm_P63 nvarchar(50) NULL,
    PdvPrm_P64 nvarchar(50) NULL,
    PdvPrm_P65 nvarchar(50) NULL,
    PdvPrm_P66 nvarchar(50) NULL,
    PdvPrm_P67 nvarchar(50) NULL,
    PdvPrm_P68 nvarchar(50) NULL,
    PdvPrm_P69 nvarchar(50) NULL,
    PdvPrm_P70 nvarchar(50) NULL,
    PdvPrm_P71 nvarchar(50) NULL,
    PdvPrm_P72 nvarchar(50) NULL,
    PdvPrm_P73 nvarchar(50) NULL,
    PdvPrm_P74 nvarchar(50) NULL,
    PdvPrm_P75 nvarchar(50) NULL,
    PdvPrm_P76 nvarchar(50) NULL,
    PdvPrm_VtaUltAno2 decimal(18,4) NULL DEFAULT 0,
    PdvPrm_VtaUltAno3 decimal(18,4) NULL DEFAULT 0,
    PdvPrm_VtaUltAno4 decimal(18,4) NULL DEFAULT 0,
    PdvPrm_VtaUltVal decimal(18,4) NULL DEFAULT 0,
    PdvPrm_MaxPer int NULL
)
GO

INSERT INTO PdvPrm (PdvPrm_Cve) VALUES ('0001')
GO

CREATE TABLE PdvSuc (
    PdvSuc_Cve char(3) NOT NULL PRIMARY KEY,
    PdvSuc_Des nvarchar(100) NULL,
    PdvSuc_Url nvarchar(100) NULL,
    PdvSuc_Psw nvarchar(50) NULL,
    PdvSuc_Lic nvarchar(20) NULL
)
GO

CREATE TABLE PdvCta (
    PdvCta_Con int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PdvCta_Hor char(5) NULL,
    PdvCta_Fec datetime NULL,
    PdvCta_Pos char(2) NULL,
    PdvCta_Cta char(6) NULL,
    PdvCta_Per int NULL DEFAULT 0,
    PdvCta_Not int NULL DEFAULT 0,
    PdvCta_Abr varchar(10) NULL,
    PdvCta_Cla char(1) NULL,
    PdvCta_Cli varchar(10) NULL,
    PdvCta_Sub decimal(18,4) NULL DEFAULT 0,
    PdvCta_Iva decimal(18,4) NULL DEFAULT 0,
    PdvCta_Cre decimal(18,4) NULL DEFAULT 0,
    PdvCta_Cam decimal(18,4) NULL DEFAULT 0,
    PdvCta_Caj varchar(10) NULL,
    PdvCta_Fol int NULL DEFAULT 0,
    PdvCta_Loc char(1) NULL,
    PdvCta_Hrc char(5) NULL,
    PdvCta_Sta char(1) NULL,
    PdvCta_Env int NULL DEFAULT 0,
    PdvCta_NomCta varchar(40) NULL,
    PdvCta_NumImp int NULL DEFAULT 0,
    PdvCta_TipVxt varchar(20) NULL,
    PdvCta_StaAbi char(1) NULL,
    PdvCta_Pro decimal(18,4) NULL DEFAULT 0,
    PdvCta_91 decimal(18,4) NULL DEFAULT 0,
    PdvCta_92 decimal(18,4) NULL DEFAULT 0,
    PdvCta_93 decimal(18,4) NULL DEFAULT 0,
    PdvCta_94 decimal(18,4) NULL DEFAULT 0,
    PdvCta_95 decimal(18,4) NULL DEFAULT 0,
    PdvCta_96 decimal(18,4) NULL DEFAULT 0,
    PdvCta_97 decimal(18,4) NULL DEFAULT 0,
    PdvCta_98 decimal(18,4) NULL DEFAULT 0,
    PdvCta_99 decimal(18,4) NULL DEFAULT 0,
    PdvCta_FolTxt char(6) NULL,
    PdvCta_Dia int NULL DEFAULT 0,
    PdvCta_Tip int NULL DEFAULT 0,
    PdvCta_Hom int NULL DEFAULT 0,
    PdvCta_Fwd char(1) NULL DEFAULT '0',
    PdvCta_Nota char(1) NULL DEFAULT '0',
    PdvCta_StaEsEfe char(1) NULL DEFAULT '0',
    PdvCta_NumPro varchar(10) NULL,
    PdvCta_SubCalc decimal(18,4) NULL DEFAULT 0,
    PdvCta_IvaCalc decimal(18,4) NULL DEFAULT 0,
    PdvCta_StaWeb int NULL DEFAULT 0,
    PdvCta_FecImp datetime NULL,
    PdvCta_TarCer varchar(30) NULL,
    PdvCta_SalCer decimal(18,4) NULL DEFAULT 0,
    PdvCta_PagCer decimal(18,4) NULL DEFAULT 0,
    PdvCta_TarPun varchar(30) NULL,
    PdvCta_SalPun decimal(18,4) NULL DEFAULT 0,
    PdvCta_StaMan char(1) NULL DEFAULT '0',
    PdvCta_AutDsc varchar(10) NULL,
    PdvCta_DscCalc decimal(18,4) NULL DEFAULT 0
)
GO

CREATE TABLE PdvCdx (
    PdvCdx_Cve int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PdvCdx_Ptr int NULL,
    PdvCdx_Hor char(5) NULL,
    PdvCdx_Fec datetime NULL,
    PdvCdx_Pos char(2) NULL,
    PdvCdx_Cta char(6) NULL,
    PdvCdx_Not int NULL DEFAULT 0,
    PdvCdx_StaEnv char(1) NULL,
    PdvCdx_Can decimal(18,4) NULL DEFAULT 0,
    PdvCdx_Uni decimal(18,4) NULL DEFAULT 0,
    PdvCdx_Sub decimal(18,4) NULL DEFAULT 0,
    PdvCdx_Vod char(1) NULL DEFAULT '.',
    PdvCdx_GteCanc varchar(10) NULL DEFAULT '.',
    PdvCdx_HorCanc char(5) NULL DEFAULT '.',
    PdvCdx_Plu char(5) NULL,
    PdvCdx_Iva decimal(18,4) NULL DEFAULT 0,
    PdvCdx_Abr varchar(10) NULL,
    PdvCdx_Ord varchar(10) NULL,
    PdvCdx_Loc char(1) NULL,
    PdvCdx_Mca varchar(2) NULL DEFAULT '.',
    Pdvcdx_Reo char(1) NULL DEFAULT '1',
    PdvCdx_NomL varchar(100) NULL,
    PdvCdx_NomC varchar(100) NULL,
    PdvCdx_VodImp char(1) NULL DEFAULT '0',
    PdvCdx_StaAbi char(1) NULL,
    PdvCdx_Fwd char(1) NULL DEFAULT '0',
    PdvCdx_Sku varchar(20) NULL,
    PdvCdx_NumVen varchar(10) NULL,
    PdvCdx_Bono decimal(18,4) NULL DEFAULT 0,
    PdvCdx_StaCort char(1) NULL DEFAULT '0',
    PdvCdx_TabIva char(1) NULL DEFAULT '0',
    PdvCdx_SubCalc decimal(18,4) NULL DEFAULT 0,
    PdvCdx_IvaCalc decimal(18,4) NULL DEFAULT 0,
    PdvCdx_DscCalc decimal(18,4) NULL DEFAULT 0,
    PdvCdx_DscPlu int NULL DEFAULT 0,
    PdvCdx_AutDsc varchar(10) NULL
)
GO

CREATE TABLE PdvPag (
    PdvPag_Con int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PdvPag_Ptr int NULL,
    PdvPag_Hor char(5) NULL,
    PdvPag_Fec datetime NULL,
    PdvPag_Pos char(2) NULL,
    PdvPag_Cta char(6) NULL,
    PdvPag_Not int NULL DEFAULT 0,
    PdvPag_StaEnv char(1) NULL,
    PdvPag_Abr varchar(10) NULL,
    PdvPag_Ord varchar(10) NULL,
    PdvPag_Loc char(1) NULL,
    PdvPag_Plu char(5) NULL,
    PdvPag_NomL varchar(100) NULL,
    PdvPag_NomC varchar(100) NULL,
    PdvPag_Imp decimal(18,4) NULL DEFAULT 0,
    PdvPag_Pro decimal(18,4) NULL DEFAULT 0,
    PdvPag_Tca decimal(18,4) NULL DEFAULT 1,
    PdvPag_Nota varchar(3) NULL,
    PdvPag_Ext varchar(20) NULL
)
GO

CREATE TABLE PdvPlu (
    PdvPlu_Cve char(5) NOT NULL PRIMARY KEY,
    PdvPlu_NomL varchar(100) NULL,
    PdvPlu_NomC varchar(40) NULL,
    PdvPlu_Pre1 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Tab char(3) NULL DEFAULT '0',
    PdvPlu_Mod char(1) NULL DEFAULT '0',
    PdvPlu_Pre2 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Pre3 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Pre4 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Pre5 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Pre6 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Pre7 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Pre8 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_Pre9 decimal(18,4) NULL DEFAULT 0,
    PdvPlu_TabIva char(1) NULL DEFAULT '0',
    PdvPlu_Vec varchar(100) NULL,
    PdvPlu_CanPlu decimal(18,4) NULL DEFAULT 0
)
GO

-- Column 4 is the sale class that an account opened by the employee takes (PdvCta_Cla).
CREATE TABLE PdvEmp (
    PdvEmp_Cve varchar(10) NOT NULL PRIMARY KEY,
    PdvEmp_NomL varchar(100) NULL,
    PdvEmp_NomC varchar(40) NULL,
    PdvEmp_Aut varchar(10) NULL DEFAULT '0',
    PdvEmp_Cla char(1) NULL DEFAULT '8',
    PdvEmp_Psw varchar(50) NULL,
    PdvEmp_Email varchar(100) NULL,
    PdvEmp_Sta char(1) NULL DEFAULT '0',
    PdvEmp_Turno char(1) NULL DEFAULT '0',
    PdvEmp_Vec varchar(100) NULL,
    PdvEmp_VecEmpPos varchar(100) NULL,
    PdvEmp_MaxCta int NULL DEFAULT 0,
    PdvEmp_EfeCaj decimal(18,4) NULL DEFAULT 0,
    PdvEmp_MaxEfe decimal(18,4) NULL DEFAULT 0,
    PdvEmp_UltCta int NULL DEFAULT 0
)
GO

-- Column 5 is the location that an account opened on the terminal takes (PdvCta_Loc).
CREATE TABLE PdvPos (
    PdvPos_Cve char(2) NOT NULL PRIMARY KEY,
    PdvPos_Des varchar(40) NULL,
    PdvPos_Sta char(1) NULL DEFAULT '0',
    PdvPos_Tpo int NULL DEFAULT 0,
    PdvPos_Vec varchar(100) NULL,
    PdvPos_Loc char(1) NULL DEFAULT '1',
    PdvPos_Ip varchar(50) NULL,
    PdvPos_TabIni char(3) NULL,
    PdvPos_TabPag char(3) NULL,
    PdvPos_Url varchar(100) NULL
)
GO

CREATE TABLE PdvCli (
    PdvCli_Cve varchar(10) NOT NULL PRIMARY KEY,
    PdvCli_Nom varchar(100) NULL,
    PdvCli_Dom varchar(100) NULL,
    PdvCli_Col varchar(60) NULL,
    PdvCli_Ciu varchar(60) NULL,
    PdvCli_Cp varchar(10) NULL,
    PdvCli_Email varchar(100) NULL,
    PdvCli_Tel varchar(20) NULL,
    PdvCli_Cel varchar(20) NULL,
    PdvCli_Vec varchar(100) NULL,
    PdvCli_Lin1 varchar(100) NULL,
    PdvCli_Lin2 varchar(100) NULL,
    PdvCli_Lin3 varchar(100) NULL,
    PdvCli_Lin4 varchar(100) NULL,
    PdvCli_StaCre char(1) NULL DEFAULT '0',
    PdvCli_FecAlt datetime NULL,
    PdvCli_MaxCreDia decimal(18,4) NULL DEFAULT 0,
    PdvCli_MaxCreMes decimal(18,4) NULL DEFAULT 0,
    PdvCli_MaxCreAno decimal(18,4) NULL DEFAULT 0
)
GO

-- Sale types: the key is read as Integer (Pdv_TpoVta) and RTRIMmed (BackendPdv), so it is an int.
CREATE TABLE PdvTpo (
    PdvTpo_Cve int NOT NULL PRIMARY KEY,
    PdvTpo_Des varchar(40) NULL,
    PdvTpo_Tab int NULL DEFAULT 0,
    PdvTpo_Img varchar(255) NULL,
    PdvTpo_Let int NULL DEFAULT 0,
    PdvTpo_Imp varchar(10) NULL,
    PdvTpo_Nva varchar(10) NULL
)
GO

CREATE TABLE PdvTip (
    PdvTip_Cve char(1) NOT NULL PRIMARY KEY,
    PdvTip_Des varchar(40) NULL
)
GO

CREATE TABLE PdvMca (
    PdvMca_Cve varchar(2) NOT NULL PRIMARY KEY,
    PdvMca_Des varchar(60) NULL
)
GO

CREATE TABLE PdvIva (
    PdvIva_Cve char(1) NOT NULL PRIMARY KEY,
    PdvIva_Porc decimal(18,4) NOT NULL DEFAULT 0
)
GO

CREATE TABLE PdvLoc (
    PdvLoc_Cve char(1) NOT NULL PRIMARY KEY,
    PdvLoc_Des varchar(40) NULL
)
GO

CREATE TABLE PdvSku (
    PdvSku_Cve varchar(20) NOT NULL PRIMARY KEY,
    PdvSku_NomL varchar(100) NULL,
    PdvSku_NomC varchar(40) NULL
)
GO

CREATE TABLE PdvDat (
    PdvDat_Cve varchar(10) NOT NULL PRIMARY KEY
)
GO

CREATE TABLE PdvTbc (
    PdvTbc_Cve varchar(10) NOT NULL PRIMARY KEY
)
GO

CREATE TABLE PdvTbt (
    PdvTbt_Cve varchar(10) NOT NULL PRIMARY KEY
)
GO

-- Print queue: one row per account (PdvCta_Con), upserted.
CREATE TABLE PdvImpTab (
    PdvImpTab_Ptr int NOT NULL PRIMARY KEY,
    PdvImpTab_Pos char(2) NULL,
    PdvImpTab_Emp varchar(10) NULL,
    PdvImpTab_Sta char(1) NULL DEFAULT '0',
    PdvImpTab_Not char(1) NULL DEFAULT '0'
)
GO

-- Kitchen tickets: the key comes from sp_FolioCmd and is inserted explicitly, so no IDENTITY.
CREATE TABLE PdvCtaTab (
    PdvCtaTab_Cve int NOT NULL PRIMARY KEY,
    PdvCtaTab_Cta char(6) NULL,
    PdvCtaTab_Emp varchar(10) NULL,
    PdvCtaTab_Per varchar(10) NULL,
    PdvCtaTab_Not varchar(10) NULL,
    PdvCtaTab_Pos char(2) NULL,
    PdvCtaTab_Tip varchar(10) NULL,
    PdvCtaTab_Sta char(1) NULL DEFAULT '0',
    PdvCtaTab_Cli varchar(10) NULL,
    PdvCtaTab_Vta varchar(20) NULL
)
GO

CREATE TABLE PdvCdxTab (
    PdvCdxTab_Cve int NOT NULL,
    PdvCdxTab_Plu char(5) NULL,
    PdvCdxTab_Can varchar(20) NULL,
    PdvCdxTab_NomL varchar(100) NULL,
    PdvCdxTab_Vod char(1) NULL DEFAULT '.',
    PdvCdxTab_Not varchar(10) NULL
)
GO

CREATE TABLE PdvPor (
    PdvPor_Cve int NOT NULL PRIMARY KEY,
    PdvPor_Por decimal(18,4) NULL DEFAULT 0
)
GO

CREATE TABLE PdvPun (
    PdvPun_Cve int NOT NULL PRIMARY KEY,
    PdvPun_Pun int NULL DEFAULT 0,
    PdvPun_Imp decimal(18,4) NULL DEFAULT 0
)
GO

CREATE TABLE PdvPunPor (
    PdvPunPor_Cve int NOT NULL PRIMARY KEY,
    PdvPunPor_Pun int NULL DEFAULT 0,
    PdvPunPor_Por decimal(18,4) NULL DEFAULT 0
)
GO

-- Boards of the tablet back end: _Pos (button configuration, 'e' = empty) and _Aspecto (tile size
-- '0'-'3') hold one character per button.
CREATE TABLE PdvTableros (
    PdvTablero_Cve char(3) NOT NULL PRIMARY KEY,
    PdvTablero_Img varchar(255) NULL,
    PdvTablero_Des varchar(40) NULL,
    PdvTablero_Aspecto varchar(100) NULL,
    PdvTablero_Nva char(1) NULL DEFAULT '0',
    PdvTablero_Pos varchar(100) NULL
)
GO

-- Board buttons of the tablet back end.
CREATE TABLE Tableros (
    ID_tabitem varchar(10) NOT NULL PRIMARY KEY,
    ID_tablero char(3) NULL,
    ID_orden int NULL DEFAULT 0,
    Nom_fac_des_plu varchar(5) NULL,
    Tex_tab_item varchar(100) NULL,
    ID_tab_nomC varchar(40) NULL,
    CLR_tab_item varchar(40) NULL,
    ID_tab_des varchar(100) NULL,
    ID_tab_table varchar(3) NULL,
    ID_tab_image varchar(255) NULL,
    ID_tab_letBla int NOT NULL DEFAULT 0,
    ID_tab_letNeg int NOT NULL DEFAULT 0,
    ID_tab_tamLet int NOT NULL DEFAULT 0,
    ID_tab_imagen bit NOT NULL DEFAULT 0
)
GO

-- Products by terminal of the tablet back end (one column per terminal slot).
CREATE TABLE Plu (
    MultiID_1A varchar(5) NULL,
    MultiID_1B varchar(5) NULL,
    MultiID_2A varchar(5) NULL,
    MultiID_2B varchar(5) NULL,
    MultiID_3A varchar(5) NULL,
    MultiID_3B varchar(5) NULL,
    MultiID_4A varchar(5) NULL,
    MultiID_4B varchar(5) NULL,
    MultiID_5A varchar(5) NULL,
    MultiID_5B varchar(5) NULL,
    MultiID_6A varchar(5) NULL,
    MultiID_6B varchar(5) NULL,
    MultiID_7A varchar(5) NULL,
    MultiID_7B varchar(5) NULL,
    MultiID_8A varchar(5) NULL,
    MultiID_8B varchar(5) NULL,
    MultiID_9A varchar(5) NULL,
    MultiID_9B varchar(5) NULL,
    MultiID_10A varchar(5) NULL,
    MultiID_10B varchar(5) NULL
)
GO

-- Employees as the tablet back end reads them.
CREATE VIEW vwEmp AS
SELECT PdvEmp_Cve AS aCve,
       PdvEmp_NomL AS aNomL,
       PdvEmp_NomC AS aNomC,
       PdvEmp_Aut AS aAut,
       PdvEmp_Psw AS aPsw,
       PdvEmp_Email AS aEmail,
       PdvEmp_Sta AS aSta,
       PdvEmp_Turno AS aTur,
       PdvEmp_Vec AS aVec,
       PdvEmp_VecEmpPos AS aVecEmpPos,
       PdvEmp_MaxCta AS aMaxCta
  FROM PdvEmp
GO

-- Terminals with the description of their first board and of their location, and the
-- commercial name from the parameters row.
CREATE VIEW vwPos AS
SELECT P.PdvPos_Cve AS aCve,
       P.PdvPos_Des AS aDes,
       P.PdvPos_Sta AS aSta,
       P.PdvPos_TabIni AS aTabIni,
       T.PdvTablero_Des AS aDesTab,
       P.PdvPos_Vec AS aVec,
       P.PdvPos_Loc AS aLoc,
       L.PdvLoc_Des AS aDesLoc,
       R.PdvPrm_NomCom AS aNomCom,
       P.PdvPos_TabPag AS aTabPag,
       P.PdvPos_Url AS aUrl,
       P.PdvPos_Ip AS aIp,
       P.PdvPos_Tpo AS aTpo
  FROM PdvPos AS P
  LEFT JOIN PdvTableros AS T ON T.PdvTablero_Cve = P.PdvPos_TabIni
  LEFT JOIN PdvLoc AS L ON L.PdvLoc_Cve = P.PdvPos_Loc
  LEFT JOIN PdvPrm AS R ON R.PdvPrm_Cve = '0001'
GO

-- Products as the tablet back end reads them (columns 0-18 by position). Rows whose key is
-- shorter than five characters are categories; one-character keys are the top categories
-- (empty ID_plu_cat), any other row belongs to the top category of its first character.
CREATE VIEW V_Plus AS
SELECT RTRIM(PdvPlu_Cve) AS [id],
       PdvPlu_NomL AS nombre_largo,
       PdvPlu_NomC AS nombre_corto,
       PdvPlu_Pre1 AS precio1,
       PdvPlu_Pre2 AS precio2,
       PdvPlu_Pre3 AS precio3,
       PdvPlu_Pre4 AS precio4,
       PdvPlu_Pre5 AS precio5,
       PdvPlu_Pre6 AS precio6,
       PdvPlu_Pre7 AS precio7,
       PdvPlu_Pre8 AS precio8,
       PdvPlu_Pre9 AS precio9,
       PdvPlu_TabIva AS tabla_iva,
       PdvPlu_Tab AS tabla_sig,
       PdvPlu_Vec AS vec,
       PdvPlu_Mod AS [mod],
       CAST(PdvPlu_CanPlu AS varchar(20)) AS can,
       CAST('' AS varchar(1)) AS txt,
       CASE WHEN LEN(RTRIM(PdvPlu_Cve)) < 5 THEN CAST(1 AS bit) ELSE CAST(0 AS bit) END AS category,
       CASE WHEN LEN(RTRIM(PdvPlu_Cve)) = 1 THEN CAST('' AS varchar(1)) ELSE CAST(SUBSTRING(PdvPlu_Cve, 1, 1) AS varchar(1)) END AS ID_plu_cat,
       PdvPlu_Pre1 AS pvp,
       PdvPlu_Cve AS ID_plu_sort,
       PdvPlu_Cve AS orden,
       PdvPlu_NomL AS SaleDAL_DESCRIPTION,
       PdvPlu_NomC AS SaleDAL_PROMOTION_CODE
  FROM PdvPlu
GO

-- Next account number (ExecuteScalar; the caller pads it to six digits).
CREATE PROCEDURE dbo.sp_FolioCta
AS
BEGIN
    UPDATE PdvPrm SET PdvPrm_FolCta = PdvPrm_FolCta + 1 WHERE PdvPrm_Cve = '0001'
    SELECT PdvPrm_FolCta FROM PdvPrm WHERE PdvPrm_Cve = '0001'
END
GO

-- Next kitchen-ticket number (ExecuteScalar; PdvCtaTab_Cve / PdvCdxTab_Cve).
CREATE PROCEDURE dbo.sp_FolioCmd
AS
BEGIN
    UPDATE PdvPrm SET PdvPrm_FolCmd = PdvPrm_FolCmd + 1 WHERE PdvPrm_Cve = '0001'
    SELECT PdvPrm_FolCmd FROM PdvPrm WHERE PdvPrm_Cve = '0001'
END
GO
