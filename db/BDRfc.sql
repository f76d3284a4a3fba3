-- Database: BDRfc_<licence>_<year> (e.g. BDRfc_000999_2025)
-- The name depends on the licence and the year, so this script names no database: the loader
-- creates it and switches to it (CREATE DATABASE x; USE x;) before running the script.
-- E-invoicing data as far as the back end uses it: only the tables, columns, views and
-- procedures that the code names, in the column order that its SELECT * readers and its
-- INSERT ... VALUES statements without a column list expect. Columns named <Table>_Pnn only hold
-- a place so that later columns keep the ordinals the code reads (nn = 0-based ordinal).
-- RfcAnaImp is created by the code itself (ModuleAnalisisImp) and is not here.
-- Seed rows: the single parameters row '0001' (not authorised: SisAut and SisDem '0', no
-- licence date) and the schema version row of this layout (RfcVersion).

-- Invoicing parameters, read by position (SELECT * ... WHERE RfcParametros_ClaveParametros = '0001').
CREATE TABLE RfcParametros (
    RfcParametros_ClaveParametros char(4) NOT NULL PRIMARY KEY,
    RfcParametros_P01 nvarchar(50) NULL,
    RfcParametros_P02 nvarchar(50) NULL,
    RfcParametros_P03 nvarchar(50) NULL,
    RfcParametros_P04 nvarchar(50) NULL,
    RfcParametros_P05 nvarchar(50) NULL,
    RfcParametros_VersionFactura nvarchar(10) NULL,
    RfcParametros_P07 nvarchar(50) NULL,
    RfcParametros_P08 nvarchar(50) NULL,
    RfcParametros_ClaveFacManual nvarchar(4) NULL,
    RfcParametros_P10 nvarchar(50) NULL,
    RfcParametros_IvaIncluidoAnt nvarchar(2) NULL,
    RfcParametros_P12 nvarchar(50) NULL,
    RfcParametros_P13 nvarchar(50) NULL,
    RfcParametros_P14 nvarchar(50) NULL,
    RfcParametros_P15 nvarchar(50) NULL,
    RfcParametros_P16 nvarchar(50) NULL,
    RfcParametros_P17 nvarchar(50) NULL,
    RfcParametros_P18 nvarchar(50) NULL,
    RfcParametros_P19 nvarchar(50) NULL,
    RfcParametros_P20 nvarchar(50) NULL,
    RfcParametros_P21 nvarchar(50) NULL,
    RfcParametros_Serie nvarchar(10) NULL,
    RfcParametros_RutKey nvarchar(255) NULL,
    RfcParametros_PswKey nvarchar(100) NULL,
    RfcParametros_RutCer nvarchar(255) NULL,
    RfcParametros_NumCer nvarchar(30) NULL,
    RfcParametros_FecCadCer nvarchar(30) NULL,
    RfcParametros_NumApr nvarchar(20) NULL,
    RfcParametros_AnoApr nvarchar(10) NULL,
    RfcParametros_Num nvarchar(20) NULL,
    RfcParametros_Cp nvarchar(10) NULL,
    RfcParametros_Mun nvarchar(100) NULL,
    RfcParametros_ClaveCiudad nvarchar(10) NULL,
    RfcParametros_SvrSmtp nvarchar(100) NULL,
    RfcParametros_CveSmtp nvarchar(100) NULL,
    RfcParametros_SegSmtp nvarchar(1) NULL,
    RfcParametros_PtoSmtp nvarchar(10) NULL,
    RfcParametros_DeEmi nvarchar(100) NULL,
    RfcParametros_PswEmi nvarchar(100) NULL,
    RfcParametros_AsuEmi nvarchar(250) NULL,
    RfcParametros_MsgEmi nvarchar(1000) NULL,
    RfcParametros_Copia nvarchar(250) NULL,
    RfcParametros_VecRfc nvarchar(100) NULL,
    RfcParametros_Dom nvarchar(100) NULL,
    RfcParametros_Col nvarchar(100) NULL,
    RfcParametros_P46 nvarchar(50) NULL,
    RfcParametros_Rfc nvarchar(13) NULL,
    RfcParametros_LugExp nvarchar(100) NULL,
    RfcParametros_Interes decimal(18,4) NULL DEFAULT 0,
    RfcParametros_P50 nvarchar(50) NULL,
    RfcParametros_Mensaje nvarchar(1000) NULL,
    RfcParametros_P52 nvarchar(50) NULL,
    RfcParametros_P53 nvarchar(50) NULL,
    RfcParametros_P54 nvarchar(50) NULL,
    RfcParametros_P55 nvarchar(50) NULL,
    RfcParametros_Url nvarchar(255) NULL,
    RfcParametros_P57 nvarchar(50) NULL,
    RfcParametros_IvaIncluido nvarchar(1) NULL,
    RfcParametros_DecIva decimal(18,4) NULL DEFAULT 0,
    RfcParametros_NumPac int NULL DEFAULT 0,
    RfcParametros_UsuPac nvarchar(100) NULL,
    RfcParametros_PswPac nvarchar(100) NULL,
    RfcParametros_SvrRed nvarchar(100) NULL,
    RfcParametros_P64 nvarchar(50) NULL,
    RfcParametros_DomExe nvarchar(100) NULL,
    RfcParametros_NumExe nvarchar(20) NULL,
    RfcParametros_ColExe nvarchar(100) NULL,
    RfcParametros_ExpEn nvarchar(10) NULL,
    RfcParametros_CpExe nvarchar(10) NULL,
    RfcParametros_MunExe nvarchar(100) NULL,
    RfcParametros_IntRegFis int NULL DEFAULT 0,
    RfcParametros_IntForPag int NULL DEFAULT 0,
    RfcParametros_IntMetPag int NULL DEFAULT 0,
    RfcParametros_RegFis nvarchar(250) NULL,
    RfcParametros_ForPag nvarchar(250) NULL,
    RfcParametros_MetPag nvarchar(250) NULL,
    RfcParametros_Tca decimal(18,4) NULL DEFAULT 1,
    RfcParametros_UltCli int NULL DEFAULT 0,
    RfcParametros_WebEmp nvarchar(250) NULL,
    RfcParametros_SisAut nvarchar(1) NULL DEFAULT '0',
    RfcParametros_SisDem nvarchar(1) NULL DEFAULT '0',
    RfcParametros_FecOpe datetime NULL,
    RfcParametros_Tab int NULL DEFAULT 3,
    RfcParametros_Car nvarchar(100) NULL,
    RfcParametros_P85 nvarchar(50) NULL,
    RfcParametros_P86 nvarchar(50) NULL,
    RfcParametros_P87 nvarchar(50) NULL,
    RfcParametros_P88 nvarchar(50) NULL,
    RfcParametros_P89 nvarchar(50) NULL,
    RfcParametros_P90 nvarchar(50) NULL,
    RfcParametros_RegFis2 nvarchar(250) NULL,
    RfcParametros_ForPag2 nvarchar(250) NULL,
    RfcParametros_MetPag2 nvarchar(250) NULL,
    RfcParametros_Ucfdi nvarchar(250) NULL,
    RfcParametros_RfcPac nvarchar(13) NULL,
    RfcParametros_P96 nvarchar(50) NULL,
    RfcParametros_Dias int NULL DEFAULT 29,
    RfcParametros_P98 nvarchar(50) NULL,
    RfcParametros_P99 nvarchar(50) NULL,
    RfcParametros_P100 nvarchar(50) NULL,
    RfcParametros_P101 nvarchar(50) NULL,
    RfcParametros_P102 nvarchar(50) NULL,
    RfcParametros_P103 nvarchar(50) NULL,
    RfcParametros_P104 nvarchar(50) NULL,
    RfcParametros_P105 nvarchar(50) NULL,
    RfcParametros_TasaIsrResico decimal(18,4) NULL DEFAULT 1.25,
    RfcParametros_FolioRfc int NOT NULL DEFAULT 0
)
GO

INSERT INTO RfcParametros (RfcParametros_ClaveParametros, RfcParametros_SisAut, RfcParametros_SisDem) VALUES ('0001', '0', '0')
GO

-- Schema version vector: the number of '1' flags is the layout's version. This layout (RfcCardex
-- with 10 columns) is version 45; 57 or more would mean the 18-column RfcCardex with IEPS.
CREATE TABLE RfcVersion (
    RfcVersion_Vector nvarchar(100) NOT NULL
)
GO

INSERT INTO RfcVersion (RfcVersion_Vector) VALUES ('1111111111111111111111111111111111111111111110000000000000000000000000000000000000000000000000000000')
GO

-- Invoice concepts; '0000' is the default concept, RfcParametros column 9 the generic one.
CREATE TABLE rfcConceptos (
    rfcConceptos_ClaveConcepto char(4) NOT NULL PRIMARY KEY,
    rfcConceptos_Descripcion nvarchar(250) NULL,
    rfcConceptos_P02 nvarchar(50) NULL,
    rfcConceptos_Unidad nvarchar(20) NULL,
    rfcConceptos_CveSat nvarchar(10) NULL,
    rfcConceptos_UniSat nvarchar(10) NULL,
    rfcConceptos_CtaPred nvarchar(50) NULL,
    rfcConceptos_CveSatDes nvarchar(250) NULL,
    rfcConceptos_UniSatDes nvarchar(250) NULL
)
GO

CREATE TABLE RfcCiudades (
    RfcCiudades_ClaveCiudad nvarchar(10) NOT NULL PRIMARY KEY,
    RfcCiudades_Ciudad nvarchar(100) NULL,
    RfcCiudades_Estado nvarchar(100) NULL,
    RfcCiudades_Pais nvarchar(100) NULL
)
GO

-- Branches; column 2 is the SQL Server that holds the branch's BDWeb.
CREATE TABLE RfcSuc (
    RfcSuc_Cve char(3) NOT NULL PRIMARY KEY,
    RfcSuc_Nom nvarchar(100) NULL,
    RfcSuc_Svr nvarchar(100) NULL
)
GO

-- Tax clients, read by position; the dead Grabar_Rfc insert gives 26 values (0-25).
CREATE TABLE RfcClientes (
    RfcClientes_Cli nvarchar(5) NOT NULL PRIMARY KEY,
    RfcClientes_ClaveRfc nvarchar(13) NULL,
    RfcClientes_Curp nvarchar(18) NULL,
    RfcClientes_Nombre nvarchar(250) NULL,
    RfcClientes_Domicilio nvarchar(250) NULL,
    RfcClientes_Colonia nvarchar(100) NULL,
    RfcClientes_Cp nvarchar(10) NULL,
    RfcClientes_Tel nvarchar(20) NULL,
    RfcClientes_Cel nvarchar(20) NULL,
    RfcClientes_ClaveCiudad nvarchar(10) NULL,
    RfcClientes_Fol nvarchar(20) NULL,
    RfcClientes_Tipo nvarchar(1) NULL,
    RfcClientes_ClaveIva nvarchar(1) NULL,
    RfcClientes_CC nvarchar(250) NULL,
    RfcClientes_Email nvarchar(250) NULL,
    RfcClientes_Num nvarchar(20) NULL,
    RfcClientes_Mun nvarchar(100) NULL,
    RfcClientes_Email2 nvarchar(250) NULL,
    RfcClientes_Addenda nvarchar(3) NULL DEFAULT '100',
    RfcClientes_Ciudad nvarchar(100) NULL,
    RfcClientes_Estado nvarchar(100) NULL,
    RfcClientes_Pais nvarchar(100) NULL,
    RfcClientes_Lin1 nvarchar(100) NULL,
    RfcClientes_Lin2 nvarchar(100) NULL,
    RfcClientes_Lin3 nvarchar(100) NULL,
    RfcClientes_Lin4 nvarchar(100) NULL,
    RfcClientes_RegFis nvarchar(250) NULL DEFAULT '601'
)
GO

-- Invoice lines, filled by position (INSERT ... VALUES with 10 values).
CREATE TABLE RfcCardex (
    RfcCardex_Factura int NOT NULL,
    RfcCardex_Rfc nvarchar(20) NULL,
    RfcCardex_Fecha datetime NULL,
    RfcCardex_Status nvarchar(1) NULL,
    RfcCardex_Clave nvarchar(20) NULL,
    RfcCardex_Descripcion nvarchar(250) NULL,
    RfcCardex_Cantidad decimal(18,4) NULL DEFAULT 0,
    RfcCardex_Unitario decimal(18,4) NULL DEFAULT 0,
    RfcCardex_Unidad nvarchar(20) NULL,
    RfcCardex_TabIva nvarchar(100) NULL
)
GO

-- Invoices, filled by position (INSERT ... VALUES with 43 values). An invoice is Tipo 'F' and
-- keeps the folio of its ticket in FolioNota; a folio that was not stamped has Rfc 'NO TIMBRADA',
-- Serie 'Z' and FolioNota 0.
CREATE TABLE RfcFacturas (
    RfcFacturas_Factura int NOT NULL,
    RfcFacturas_Rfc nvarchar(20) NULL,
    RfcFacturas_Fecha datetime NULL,
    RfcFacturas_SubTotal decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_Iva decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_Total decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_Descuento decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_IvaRet decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_IsrRet decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_Tipo nvarchar(1) NULL,
    RfcFacturas_Ieps decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_Uuid nvarchar(40) NULL,
    RfcFacturas_SelloCfd nvarchar(max) NULL,
    RfcFacturas_SelloSat nvarchar(max) NULL,
    RfcFacturas_CadenaOriginal nvarchar(max) NULL,
    RfcFacturas_NoCertificadoSat nvarchar(30) NULL,
    RfcFacturas_UsoCfdi nvarchar(10) NULL,
    RfcFacturas_FormaPago nvarchar(10) NULL,
    RfcFacturas_MetodoPago nvarchar(10) NULL,
    RfcFacturas_RegimenFiscal nvarchar(10) NULL,
    RfcFacturas_LugarExpedicion nvarchar(10) NULL,
    RfcFacturas_Abono decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_Saldo decimal(18,4) NULL DEFAULT 0,
    RfcFacturas_FechaTimbrado datetime NULL,
    RfcFacturas_Serie nvarchar(10) NULL,
    RfcFacturas_Cli nvarchar(5) NULL,
    RfcFacturas_Status nvarchar(1) NULL,
    RfcFacturas_Nombre nvarchar(250) NULL,
    RfcFacturas_Email nvarchar(250) NULL,
    RfcFacturas_Moneda nvarchar(10) NULL,
    RfcFacturas_Version nvarchar(10) NULL,
    RfcFacturas_Observaciones nvarchar(250) NULL,
    RfcFacturas_ArchivoXml nvarchar(255) NULL,
    RfcFacturas_Pac int NULL DEFAULT 0,
    RfcFacturas_TipoCambio decimal(18,4) NULL DEFAULT 1,
    RfcFacturas_ArchivoPdf nvarchar(255) NULL,
    RfcFacturas_Usuario nvarchar(50) NULL,
    RfcFacturas_Terminal nvarchar(50) NULL,
    RfcFacturas_Origen nvarchar(1) NULL,
    RfcFacturas_FolioNota int NULL DEFAULT 0,
    RfcFacturas_FechaNota datetime NULL,
    RfcFacturas_Sucursal int NULL DEFAULT 0,
    RfcFacturas_Caja int NULL DEFAULT 0
)
GO


-- Sent mail, filled by position (INSERT ... VALUES with 7 values).
CREATE TABLE RfcEnv (
    RfcEnv_Fecha datetime NULL,
    RfcEnv_Tipo nvarchar(1) NULL,
    RfcEnv_Cli nvarchar(5) NULL,
    RfcEnv_Nombre nvarchar(250) NULL,
    RfcEnv_Email nvarchar(250) NULL,
    RfcEnv_Asunto nvarchar(500) NULL,
    RfcEnv_Mensaje nvarchar(max) NULL
)
GO

CREATE TABLE RfcIvas (
    RfcIvas_ClaveIva nvarchar(1) NOT NULL PRIMARY KEY,
    RfcIvas_Porc decimal(18,4) NOT NULL DEFAULT 0
)
GO

-- SAT catalogues of product/service keys and of unit keys.
CREATE TABLE RfcCatSat (
    RfcCatSat_Cve nvarchar(10) NOT NULL PRIMARY KEY,
    RfcCatSat_Des nvarchar(250) NULL
)
GO

CREATE TABLE RfcUniSat (
    RfcUniSat_Cve nvarchar(10) NOT NULL PRIMARY KEY,
    RfcUniSat_Des nvarchar(250) NULL
)
GO

CREATE VIEW vwCatSat AS
SELECT RfcCatSat_Cve AS aCve,
       RfcCatSat_Des AS aDes
  FROM RfcCatSat
GO

CREATE VIEW vwUniSat AS
SELECT RfcUniSat_Cve AS aCve,
       RfcUniSat_Des AS aDes
  FROM RfcUniSat
GO

-- Invoices by position (0 folio, 1 date, 2 RFC, 3 business name, 8 total, 24 series, 47 UUID).
CREATE VIEW vwRfcFacturas AS
SELECT F.RfcFacturas_Factura AS aFactura,
       F.RfcFacturas_Fecha AS aFecha,
       F.RfcFacturas_Rfc AS aRfc,
       C.RfcClientes_Nombre AS aNombre,
       F.RfcFacturas_SubTotal AS aSubTotal,
       F.RfcFacturas_Iva AS aIva,
       F.RfcFacturas_Descuento AS aDescuento,
       F.RfcFacturas_IvaRet AS aIvaRet,
       F.RfcFacturas_Total AS aTotal,
       F.RfcFacturas_IsrRet AS aIsrRet,
       F.RfcFacturas_Tipo AS aTipo,
       F.RfcFacturas_Ieps AS aIeps,
       F.RfcFacturas_SelloCfd AS aSelloCfd,
       F.RfcFacturas_SelloSat AS aSelloSat,
       F.RfcFacturas_CadenaOriginal AS aCadenaOriginal,
       F.RfcFacturas_NoCertificadoSat AS aNoCertificadoSat,
       F.RfcFacturas_UsoCfdi AS aUsoCfdi,
       F.RfcFacturas_FormaPago AS aFormaPago,
       F.RfcFacturas_MetodoPago AS aMetodoPago,
       F.RfcFacturas_RegimenFiscal AS aRegimenFiscal,
       F.RfcFacturas_LugarExpedicion AS aLugarExpedicion,
       F.RfcFacturas_Abono AS aAbono,
       F.RfcFacturas_Saldo AS aSaldo,
       F.RfcFacturas_FechaTimbrado AS aFechaTimbrado,
       F.RfcFacturas_Serie AS aSerie,
       F.RfcFacturas_Cli AS aCli,
       F.RfcFacturas_Status AS aStatus,
       F.RfcFacturas_Nombre AS aNombreFac,
       F.RfcFacturas_Email AS aEmail,
       F.RfcFacturas_Moneda AS aMoneda,
       F.RfcFacturas_Version AS aVersion,
       F.RfcFacturas_Observaciones AS aObservaciones,
       F.RfcFacturas_ArchivoXml AS aArchivoXml,
       F.RfcFacturas_Pac AS aPac,
       F.RfcFacturas_TipoCambio AS aTipoCambio,
       F.RfcFacturas_ArchivoPdf AS aArchivoPdf,
       F.RfcFacturas_Usuario AS aUsuario,
       F.RfcFacturas_Terminal AS aTerminal,
       F.RfcFacturas_Origen AS aOrigen,
       F.RfcFacturas_FolioNota AS aFolioNota,
       F.RfcFacturas_FechaNota AS aFechaNota,
       F.RfcFacturas_Sucursal AS aSucursal,
       F.RfcFacturas_Caja AS aCaja,
       C.RfcClientes_Email AS aEmailCli,
       C.RfcClientes_RegFis AS aRegFisCli,
       C.RfcClientes_Cp AS aCpCli,
       C.RfcClientes_Domicilio AS aDomicilioCli,
       F.RfcFacturas_Uuid AS aUuid
  FROM RfcFacturas AS F
  LEFT JOIN RfcClientes AS C ON C.RfcClientes_Cli = F.RfcFacturas_Cli
GO

-- Invoice lines with their invoice, for the PDF layout (rows are rewritten in memory).
CREATE VIEW vwRfcFactura AS
SELECT F.RfcFacturas_Factura AS aNumeroFactura,
       F.RfcFacturas_Cli AS aCli,
       F.RfcFacturas_Serie AS aSerie,
       F.RfcFacturas_Fecha AS aFecha,
       F.RfcFacturas_Rfc AS aRfc,
       C.RfcClientes_Nombre AS aNombre,
       F.RfcFacturas_Uuid AS aUuid,
       F.RfcFacturas_SubTotal AS aSubtotal,
       F.RfcFacturas_Descuento AS aDsc,
       F.RfcFacturas_Iva AS aIva,
       F.RfcFacturas_Total AS aTotal,
       D.RfcCardex_Clave AS aClave,
       D.RfcCardex_Descripcion AS aDescripcion,
       D.RfcCardex_Cantidad AS aCantidad,
       D.RfcCardex_Unitario AS aUnitario,
       D.RfcCardex_Unidad AS aUnidad,
       D.RfcCardex_TabIva AS aTabIva,
       CAST('' AS nvarchar(250)) AS aDesCveSat,
       CAST('' AS nvarchar(250)) AS aDesUniSat,
       CAST('' AS nvarchar(250)) AS aTraslados,
       CAST('' AS nvarchar(250)) AS aBase,
       CAST('' AS nvarchar(250)) AS aImpuesto,
       CAST('' AS nvarchar(250)) AS aTipoFactor,
       CAST('' AS nvarchar(250)) AS aTasaOCuota,
       CAST('' AS nvarchar(250)) AS aImporte,
       CAST('' AS nvarchar(250)) AS aDescuento,
       F.RfcFacturas_IsrRet AS aIsrRet,
       CAST(NULL AS varbinary(max)) AS aJpg
  FROM RfcFacturas AS F
  JOIN RfcCardex AS D ON D.RfcCardex_Factura = F.RfcFacturas_Factura
  LEFT JOIN RfcClientes AS C ON C.RfcClientes_Cli = F.RfcFacturas_Cli
GO

-- Invoice-line template: read only for its columns (WHERE aClave = 'AAAA'); rows are added in
-- memory, with text such as 'Base: 12.00' in the text columns.
CREATE VIEW vwRfcCardex AS
SELECT RfcCardex_Clave AS aClave,
       RfcCardex_Descripcion AS aDescripcion,
       RfcCardex_Cantidad AS aCantidad,
       RfcCardex_Unitario AS aUnitario,
       CAST(RfcCardex_Cantidad * RfcCardex_Unitario AS decimal(18,4)) AS aExtension,
       RfcCardex_Unidad AS aUnidad,
       RfcCardex_TabIva AS aTabIva,
       CAST('' AS nvarchar(20)) AS aCveSat,
       CAST('' AS nvarchar(20)) AS aUniSat,
       CAST('' AS nvarchar(50)) AS aCtaPred,
       CAST('' AS nvarchar(1)) AS aStaSku,
       CAST('' AS nvarchar(20)) AS aTabIva2,
       CAST('' AS nvarchar(250)) AS aDesCveSat,
       CAST('' AS nvarchar(250)) AS aDesUniSat,
       CAST(0 AS decimal(18,4)) AS aPorcIva,
       CAST('' AS nvarchar(50)) AS aSku,
       CAST(0 AS decimal(18,4)) AS aUni2,
       CAST(0 AS decimal(18,4)) AS aDsc2,
       CAST('' AS nvarchar(250)) AS aTraslados,
       CAST('' AS nvarchar(250)) AS aBase,
       CAST('' AS nvarchar(250)) AS aImpuesto,
       CAST('' AS nvarchar(250)) AS aTipoFactor,
       CAST('' AS nvarchar(250)) AS aTasaOCuota,
       CAST('' AS nvarchar(250)) AS aImporte,
       CAST('' AS nvarchar(250)) AS aDescuento,
       CAST(0 AS decimal(18,4)) AS aIsrRet
  FROM RfcCardex
GO

-- Tickets that already have an invoice.
CREATE VIEW vwTkt AS
SELECT RfcFacturas_FolioNota AS aTkt,
       RfcFacturas_Factura AS aFactura,
       RfcFacturas_Serie AS aSerie
  FROM RfcFacturas
 WHERE RfcFacturas_Tipo = 'F'
GO

-- Next invoice folio (ExecuteScalar).
CREATE PROCEDURE dbo.FolioRfc
AS
BEGIN
    UPDATE RfcParametros SET RfcParametros_FolioRfc = RfcParametros_FolioRfc + 1 WHERE RfcParametros_ClaveParametros = '0001'
    SELECT RfcParametros_FolioRfc FROM RfcParametros WHERE RfcParametros_ClaveParametros = '0001'
END
GO

-- Reference number of the invoice about to be made (ExecuteScalar; the caller pads it to eight
-- digits): the folio that FolioRfc, called next, gives it, so its files are found by that folio.
CREATE PROCEDURE dbo.FolioRef
AS
BEGIN
    SELECT RfcParametros_FolioRfc + 1 FROM RfcParametros WHERE RfcParametros_ClaveParametros = '0001'
END
GO
