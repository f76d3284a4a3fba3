Imports System.Data.SqlClient
Imports System.IO
Imports OtpNet
Imports Newtonsoft.Json

''' <summary>
''' These fields live for the whole process, so every caller and thread reads and writes the same
''' values.
''' </summary>
Public Module Vars
    ''' <summary>
    ''' Fields declared As String with no initializer start as Nothing. VB's &amp; and = treat
    ''' Nothing like an empty string, so concatenating or comparing them before assignment works,
    ''' but calling a member such as .Trim or .Length on one throws NullReferenceException.
    ''' </summary>
    Public strGenRepsFileName As String

    ''' <summary>
    ''' The log4net ILog fields are Nothing until something assigns them, for example from
    ''' LogManager.GetLogger. Any logging call made before that throws NullReferenceException
    ''' instead of being dropped.
    ''' </summary>
    Public logger As log4net.ILog
    Public RappiLoggerDll As log4net.ILog
    Public LordaTec_ErrorToSendLogger As log4net.ILog
    Public CurrentDir As String
    Public mStrBDRfcConn As String
    Public mStrBDWebConn As String
    Public mStrBDPdvConn As String
    Public mStrBDSvcConn As String
    Public mStrBDRepConn As String
    Public mStrBDAnvConn As String
    Public mStrSucVtConn As String
    Public mStrBDDatConn As String
    Public mStrBDDelConn As String
    Public mPathMVCFiles As String
    Public mIp As String
    Public mGC As String
    Public mStrPdvSvrSQL As String
    ''' <summary>
    ''' There is only one copy of this query text. If two callers build a query here at the same
    ''' time, either may run the text the other wrote last, so a query has to be built and executed
    ''' without another assignment in between.
    ''' </summary>
    Public strSQLQuery As String
    Public mStrVipSvrSQL As String
    Public mStrCerSvrSQL As String
    Public mStrRfcSvrSQL As String
    Public mStrSvcSvrSQL As String
    Public mStrRepSvrSQL As String
    Public mStrAnvSvrSQL As String
    Public mStrDelSvrSQL As String
    Public mStrPdvLic As String
    Public mStrCerLic As String
    Public mStrVipLic As String
    Public mStrRfcLic As String
    Public mStrAnvLic As String
    Public mTxtNom As String
    Public mTxtDom As String
    Public mTxtCol As String
    Public mTxtCp As String
    Public mTxtEma As String
    Public mTxtNum As String
    Public mTxtMun As String
    Public mTxtCiu As String
    Public mTxtEdo As String
    Public mTxtPai As String
    Public mTxtRfc As String
    Public mTxtCurp As String
    Public mTxtEma2 As String
    Public mTxtCve As String
    Public mStrBDRfc As String
    Public mStrYear As String
    Public strRptFactura As String
    ''' <summary>
    ''' A Boolean field with no initializer starts as False. Code that tests it before configuration
    ''' is loaded takes the False branch.
    ''' </summary>
    Public mBolProd As Boolean
    Public mStrUsoCFDICve As String
    Public mStrUsoCFDIDesc As String
    ''' <summary>
    ''' Lookup dictionaries declared without New stay Nothing until something assigns them. Reading
    ''' them before that fails.
    ''' </summary>
    Public idxUsoCFDI As Dictionary(Of String, DataRow)

    Public mBNNota As String
    Public mBNMsg As String
    ''' <summary>
    ''' Decimal fields start at 0D and keep base-10 amounts exactly. For example, 0.1D + 0.2D equals
    ''' 0.3D, while the same sum in Double is 0.30000000000000004 and fails an equality check.
    ''' </summary>
    Public mBNTotalVerificar As Decimal
    Public mBNTotal As Decimal
    Public mBNSubTotal As Decimal
    Public mBNIva As Decimal
    Public mBNDesc As Decimal
    Public mBNSuma As Decimal
    Public mBNPropinas As Decimal
    Public mStrFolioTicket As String
    Public mStrFechaTicket As String
    Public mStrSucurTicket As String
    Public mStrPdvMesero As String
    Public mStrPdvCajero As String
    Public mStrPdvTerminal As String
    Public mStrPdvPrefNomCta As String
    Public mStrPdvTipoVta As String
    Public mStrPdvSucursal As String
    ''' <summary>
    ''' Int32 fields with no initializer start at 0, so a 0 here can mean either a stored zero or a
    ''' value that was never loaded.
    ''' </summary>
    Public mIntFolPaypal As Int32
    ''' <summary>
    ''' Once these are created with the default comparer, string keys match case-sensitively, so
    ''' "A1" and "a1" are separate entries. Add with a key that is already present throws
    ''' ArgumentException.
    ''' </summary>
    Public idxPlu As Dictionary(Of String, DataRow)
    Public idxEmp As Dictionary(Of String, DataRow)
    Public idxPos As Dictionary(Of String, DataRow)
    ''' <summary>
    ''' DateTime fields start at DateTime.MinValue with Kind Unspecified, so any real date compares
    ''' greater than them until they are set.
    ''' </summary>
    Public mDatFecOrdenarNota As DateTime
    Public mStrGUID As String
    Public mStrUri As String
    Public mStrUserid As String
    Public mStrUsername As String
    Public mStrGiftCardGroup As String
    Public mStrGiftCardStore As String
    Public mStrGiftCardName As String
    Public mStrGiftCardCashier As String
    Public mStrGiftCardPayPlu As String
    Public mStrGiftCardCertPlu As String
    Public mIntGiftCardPOST As Int32
    Public mStrGiftCardPos As String
    Public mStrGiftCardPrefix As String
    Public mIntGiftCardFolioPaypal As Int32
    Public mStrRewardGroup As String
    Public mStrRewardCategory As String
    Public mStrRewardStore As String
    Public mStrRewardCashier As String
    Public mStrRewardFolio As String
    Public mStrRewardNote As String
    Public mStrReportsSucName As String
    Public mIntReportsSucName As Int32
    Public mStrSvrNameSQL As String
    Public mStrNombreFiscal As String
    Public mStrImpresorReportes As String
    Public mIntPDFReports As Int32
    Public mIntReportsSucBdPdv As Int32
    Public mStrVecSup As String
    Public mStrReportsVector As String
    Public mStrGeneratedReportsVector As String
    Public mStrBDAnv As String
    Public mStrApiServer As String
    Public mStrApiUser As String
    Public mStrApiPasswd As String
    ''' <summary>
    ''' This field and the other mBol fields declared As Int32 hold numbers, not Booleans, and start
    ''' at 0. In VB, comparing an Int32 with True converts True to -1, so a test written as "= True"
    ''' matches only -1 and not 1.
    ''' </summary>
    Public mBolAllReports As Int32
    ''' <summary>
    ''' This list is Nothing until it is assigned, unlike the tables and lists created with New
    ''' below.
    ''' </summary>
    Public mLstReportsList As List(Of ReportsResponse)
    Public mBolUploadReports As Int32
    Public mBolCloudReportServer As Int32
    Public mBolUploadReportsPdf As Int32
    Public mBolArgusReports As Int32
    Public mStrArgusVtaTip As String
    Public mStrArgusVecSub As String
    Public mBolArgusRep05Otros As Int32
    ''' <summary>
    ''' Declared As DateTime, so it starts at DateTime.MinValue rather than Nothing and cannot hold
    ''' text.
    ''' </summary>
    Public mStrSaleDate As DateTime
    Public mBolRptPdfGen As Int32
    Public mWebhookSecretKey As String
    Public mStrRappiStoreId As String
    Public mStrRappiPagoPlu As String
    Public mBolRappiPago As Int32
    Public mStrPdvMeseroRappi As String
    Public mStrPdvCajeroRappi As String
    Public mStrPdvTerminalRappi As String
    Public mStrPdvPrefNomCtaRappi As String
    Public mStrPdvTipoVtaRappi As String
    ''' <summary>
    ''' Unlike dtPdvSuc and the other tables created with New, this table and the BindingSource
    ''' after it are Nothing until assigned. Reading Rows or DataSource first throws
    ''' NullReferenceException.
    ''' </summary>
    Public dtRappiSuc As DataTable
    Public bsRappiSuc As BindingSource
    Public idxRappiSuc As Dictionary(Of String, DataRow)

    Public mstrCnnBDRFC As String

    Public mCveRfc As String
    Public mFolX As String
    Public mFecX As String
    Public mBk As String
    Public mDigX As String
    Public mExisteRfc As Boolean
    Public mbolErrCop As Boolean

    Public mPathSvrVta As String
    Public mPathSvrFac As String

    Public mVersionFactura As String
    Public mFeSer As String
    Public mFeRutSel As String
    Public mFeSelPsw As String
    Public mFeRutCer As String
    Public mFeNumCer As String
    Public mfecadCer As String
    Public mFeNumApr As String
    Public mFeAnoApr As String
    Public modDom As String
    Public modCol As String
    Public modCiu As String
    Public modRfc As String
    Public mLugExp As String
    Public modNum As String
    Public modCodPos As String
    Public modMun As String
    Public modInteres As String
    Public modMensaje As String
    Public mDomExe As String
    Public mNumExe As String
    Public mColExe As String
    Public mExpEn As String
    Public mCpExe As String
    Public mMunExe As String
    Public mSvrSmtp As String
    Public mCveSmtp As String
    Public mSegSmtp As String
    Public mPtoSmtp As String
    Public mDeEmi As String
    Public mPswEmi As String
    Public mAsuEmi As String
    Public mMsgEmi As String
    Public mCopia As String
    Public mVecRfc As String
    Public mUrl As String
    Public modPathUrl As String
    Public mSvrRed As String
    Public modDecIva As Decimal
    Public mdecPorDsc As Decimal
    Public mNumPac As Int32
    Public mUltCli As Int32
    Public mintFolio As Int32
    Public mintRef As Int32
    Public modReferencia As Int32
    Public mTab As Int32
    Public mUsuPac As String
    Public mPswPac As String
    Public mRegFis As String
    Public mForPag As String
    Public mMetPag As String
    Public mMetPagDes As String
    Public modIvaIncluido As String
    Public mNomSuc As String
    Public mCar As String
    Public mMetPagWeb As String
    Public mUsoCfdi As String
    Public mRegFis2 As String
    Public mForPag2 As String
    Public mMetPag2 As String
    Public mUsoCfdi2 As String
    Public mFeCadOri As String
    Public mFeSelDig As String
    Public mUuid As String
    Public mQrcode As String
    Public mCadOriCerSat As String
    Public mSelloSat As String
    Public mCertSat As String
    Public mFecCert As String
    Public mFeFecDoc As String
    Public modNombreEmpresa As String
    Public modEdo As String
    Public modPai As String
    Public mPaiExe As String
    Public mEdoExe As String
    Public mSisAut As String
    Public mSisDem As String


    Public mCliRfc As String
    Public mCliNom As String
    Public mCliDom As String
    Public mCliCol As String
    Public mCliNum As String
    Public mCliCp As String
    Public mCliCiu As String
    Public mCliEdo As String
    Public mCliPai As String
    Public mCliMun As String
    Public mCliEma As String
    Public mCliEmaG As String
    Public mFeFol As Int32
    Public modintDigFac As Int32
    Public mFolNot As Int32

    ''' <summary>
    ''' Decimal arithmetic that goes past about 7.9 × 10^28 throws OverflowException instead of
    ''' wrapping. Values keep the scale they were given, so 1.50D prints as "1.50".
    ''' </summary>
    Public mdecSubTotal As Decimal
    Public mdecIva As Decimal
    Public mdecTotal As Decimal
    Public modTca As Decimal
    Public modDecPorIva As Decimal
    Public mdecPro As Decimal
    Public mdecDsc As Decimal
    Public mdecSub2 As Decimal
    Public mdecDsc2 As Decimal

    Public modStaRei As String
    Public modImpTxt As String
    Public mNomPac As String
    Public mMail As String
    Public mCliFol As String
    Public mCliCve As String
    Public mCtaPag As String
    Public mCliCurp As String
    Public mCiuExe As String
    Public modAno As String

    Public mPathBase As String
    Public mPathPdf As String
    Public mPathCfd As String
    Public mFac As String
    Public mFacAnt As String
    Public mFec As String
    Public mCli As String
    Public mcertificadoSello As String
    Public mclaveCertSello As String
    Public mDoc As String
    Public mQrCodeImg As String
    Public modClaveFacManual As String
    Public mSuc As String
    Public modClaveLicencia As String
    Public mstrSvrSql As String
    Public mstrPswSql As String
    Public mArch As String
    Public mArchTemp As String
    Public mLicAutPc As String
    Public modLicPc As String
    Public mLicZalvirio As String
    ''' <summary>
    ''' Starts as False. Because the flag is shared, every later reader sees whatever value was set
    ''' last until some code clears it.
    ''' </summary>
    Public mBolErr As Boolean
    Public mdatFecOpe As DateTime
    Public mintSuc As Int32
    Public mintDias As Int32
    Public strDesXC As String
    Public strUniXC As String
    Public decUniXC As Decimal
    Public decExtXC As Decimal
    Public decCanXC As Decimal
    Public mCveSat As String
    Public mUniSat As String
    Public mCtaPred As String
    Public mLugExp2 As String
    Public mMoneda As String
    Public mTipCam As String
    Public modEdoEmp As String
    Public mCveSatDes As String
    Public mUniSatDes As String
    Public mTipoDeComprobante As String
    Public mRfcPac As String
    Public mTipRel As String
    Public mUuidRel As String
    Public mMsgErr As String

    Public mLoc As String
    Public mVersionBD As String
    Public mDatFecTkt As DateTime
    Public mdecSubtotalx As Decimal
    Public mCveX As String

    ''' <summary>
    ''' These are plain module Strings, not controls, so they start as Nothing and have no Text
    ''' property.
    ''' </summary>
    Public txtNom As String
    Public txtDom As String
    Public txtCol As String
    Public txtCp As String
    Public txtEma As String
    Public txtNum As String
    Public txtMun As String
    Public txtCiu As String
    Public txtEdo As String
    Public txtPai As String
    Public txtrfc As String

    Public mStr64Pdf As String
    Public mStr64Xml As String
    Public strCardex As String
    Public mStr7zMsg As String
    Public mStr7zMsgError As String
    ''' <summary>
    ''' This dictionary is Nothing until assigned, while dtSucursales further down is created with
    ''' New and exists from startup.
    ''' </summary>
    Public idxSucursales As Dictionary(Of String, DataRow)
    Public mIntInstanciasPdv As Int32

    ''' <summary>
    ''' Module fields are initialized in declaration order. The paths below build on mPathDocs, so
    ''' moving a line above the one it uses leaves that path built from Nothing. For example, on
    ''' drive C: the data file resolves to "C:\SierraDocs\WebApi_Pdv\Data\PdvData.db".
    ''' </summary>
    Public mPathDocs As String = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\"
    Public mPathDocsPdv As String = mPathDocs & "WebApi_Pdv\"
    ''' <summary>
    ''' This path repeats the subfolder text after mPathDocs instead of building on mPathDocsPdv.
    ''' Changing the subfolder in mPathDocsPdv alone leaves the config file path pointing at the old
    ''' folder.
    ''' </summary>
    Public mPathCfgFile As String = mPathDocs & "WebApi_Pdv\Cfg\BDPdvCfg.json"
    Public mStrSQLiteDataDBFile As String = mPathDocsPdv & "Data\PdvData.db"
    ''' <summary>
    ''' The connection string is built once from mStrSQLiteDataDBFile. Changing the file path later
    ''' does not update it.
    ''' </summary>
    Public mStrSQLiteDataDBConnString As String = "Data Source=" & mStrSQLiteDataDBFile & ";Version=3;New=False;Compress=True;"
    ''' <summary>
    ''' Tables and lists created here are never Nothing, so callers can add rows before any load
    ''' step has run.
    ''' </summary>
    Public dtPdvSuc As New DataTable
    Public dtCerCer As New DataTable
    Public dtCerCdx As New DataTable
    Public mLstGiftCards As New List(Of GiftCard)
    Public dtVipCli As New DataTable
    Public dtVipCdx As New DataTable
    Public dtPdvPlu As New DataTable
    Public dtPdvTpo As New DataTable
    Public dtPdvIva As New DataTable
    Public lstRewardsCards As New List(Of RewardCard)

    ''' <summary>
    ''' Declared As Object, so the literal is stored as a boxed String. AesEncryption below receives
    ''' it once, during module initialization, and assigning a new value here later does not change
    ''' that instance.
    ''' </summary>
    Public mStrReportsPasswordRead As Object = "CHANGE_ME_KEY_16"

    ''' <summary>
    ''' Unlike the uninitialized Strings above, these eleven fields start non-Nothing, so String
    ''' members can be called on them before anything assigns them.
    ''' </summary>
    Public mDllTicket As String = New String("")
    Public mDllRFC As String = New String("")
    Public mDllNombre As String = New String("")
    Public mDllCorreo As String = New String("")
    Public mDllProd As String = New String("")
    Public mDllFolio As String = New String("")
    Public mDllStatus As String = New String("")
    Public mDllUUID As String = New String("")
    Public mDllMsg As String = New String("")
    Public mDllSerie As String = New String("")
    Public mDllRazonSocial As String = New String("")

    Public mStrNumClienteSierra As String = "2"

    ''' <summary>
    ''' One shared instance is built once, when the module is first used.
    ''' </summary>
    Public AesEncryption As New AES_Encryption(mStrReportsPasswordRead, mStrReportsPasswordRead)

    ''' <summary>
    ''' The only Int32 field in this module given a starting value. Every other Int32 and Integer
    ''' field starts at 0.
    ''' </summary>
    Public mIntPuertoTcp As Int32 = 9500

    ''' <summary>
    ''' The shared row starts as Nothing and must be set before it is read.
    ''' </summary>
    Public rwRow As DataRow = Nothing

    ''' <summary>
    ''' Path.GetPathRoot on the system directory plus "/" returns just the drive root:
    ''' "C:\Windows\system32/" gives "C:\", so this field becomes "C:\BDrive\ZBack". It has no
    ''' trailing separator, unlike modPathBmp and mStrSierraBDBakPath, so file names need
    ''' Path.Combine or an explicit backslash.
    ''' </summary>
    Public mPathVenta As String = Path.GetPathRoot(Environment.SystemDirectory & "/") & "BDrive\ZBack"
    Public mStaFac As String = "1"
    ''' <summary>
    ''' The DataView is created with no table attached. Its Table property has to be set before it
    ''' can expose any rows.
    ''' </summary>
    Public modDataView As New DataView
    Public modPathBmp As String = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\BitMaps\"
    ''' <summary>
    ''' These are bare file names. Used as paths on their own, they resolve against the process's
    ''' current directory, not against modPathBmp.
    ''' </summary>
    Public modQrCodeTxt As String = "QRCode.txt"
    Public modQrCodeBmp As String = "QRCode.bmp"
    Public mStrSierraBDBakPath As String = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraBDBak\Pdv\"

    ''' <summary>
    ''' The adapter, command, view and data set objects are shared by every caller of this module.
    ''' </summary>
    Public dapFactura As New SqlDataAdapter
    Public davFactura As New DataView
    Public dasFactura As New DataSet
    Public cmdFactura As New SqlCommand
    ''' <summary>
    ''' The table starts with no columns, so its rows can hold no values until a schema is defined.
    ''' The list after it starts empty but is never Nothing.
    ''' </summary>
    Public dtRFCClients As New DataTable
    Public lstRFCClients As New List(Of RfcClientData)

    Public strExMsg As String
    Public facturaNota As DatosFactura
    ''' <summary>
    ''' The error flag starts False explicitly and mExitCode starts at 0, so an exit code read
    ''' before any failure is recorded is 0.
    ''' </summary>
    Public mBolProcessError As Boolean = False
    Public mExitCode As Int32

    Public dtSucursales As New DataTable

    Public dtUsoCFDI As New DataTable

    ''' <summary>
    ''' These three tables start with no columns or rows, so their schema has to be set up before
    ''' rows are added. Rows.Add with more values than there are columns throws ArgumentException.
    ''' </summary>
    Public mBNdtArticulos As New DataTable
    Public mBNdtPagos As New DataTable
    Public mBNdtDescuentos As New DataTable

    ''' <summary>
    ''' Reading a column from this row before it is assigned throws NullReferenceException.
    ''' </summary>
    Public rwPlu As DataRow = Nothing

    Public mDsBdPdvData As DataSet = New DataSet

    ''' <summary>
    ''' Created with the default comparer, so keys are case-sensitive. TryGetValue avoids the
    ''' KeyNotFoundException that the indexer throws for a missing key.
    ''' </summary>
    Public mDictClasificacion As Dictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Keys are integers and each value is a string array. Adding a key that already exists throws,
    ''' while setting it through the indexer replaces the value.
    ''' </summary>
    Public mDicReportsInt As Dictionary(Of Integer, String()) = New Dictionary(Of Integer, String())

    ''' <summary>
    ''' This is a separate instance from mDicReportsInt, so clearing or filling one leaves the other
    ''' unchanged.
    ''' </summary>
    Public mDicGeneratedReportsInt As Dictionary(Of Integer, String()) = New Dictionary(Of Integer, String())

    ''' <summary>
    ''' Like mPathVenta, this path ends without a separator; on drive C: it is "C:\TrfRfc".
    ''' </summary>
    Public mstrPathRfc As String = Path.GetPathRoot(Environment.SystemDirectory & "/") & "TrfRfc"

    ''' <summary>
    ''' The adapter and command start with no connection or command text. Executing cmdCardex before
    ''' its Connection is set throws InvalidOperationException, and Fill on dapCardex needs a
    ''' SelectCommand assigned first. The view has no table until one is set.
    ''' </summary>
    Public dapCardex As New SqlDataAdapter
    Public dasCardex As New DataSet
    Public cmdCardex As New SqlCommand
    Public davCardex As New DataView
    Public datCardex As New DataTable

    ''' <summary>
    ''' Both flags are set to False explicitly, which is also the Boolean default.
    ''' </summary>
    Public bolReadURLTxt As Boolean = False

    Public mBolDebug As Boolean = False

    Public mStrOTPSecretKey As String = "OTPSECRETKEYPLACEHOLDER"
    ''' <summary>
    ''' The text is decoded from Base32 once, at module initialization. Otp.NET throws on characters
    ''' outside the Base32 alphabet, which would make the whole module fail to initialize. Changing
    ''' mStrOTPSecretKey later does not update these bytes.
    ''' </summary>
    Public mOTPSecretKey As Byte() = Base32Encoding.ToBytes(mStrOTPSecretKey)
    ''' <summary>
    ''' Has no initializer, so it starts False. mOTPSecretKey above is decoded at initialization
    ''' whether or not this flag is ever set.
    ''' </summary>
    Public mBolUseOTPPass As Boolean

    ''' <summary>
    ''' The expiry is kept as a String, so checking it against the clock needs a parse into DateTime
    ''' first. All three token fields start as Nothing.
    ''' </summary>
    Public mStrToken As String
    Public mStrRefresh_Token As String
    Public mStrTokenExpire As String
    ''' <summary>
    ''' This field has no As clause, so it is typed Object.
    ''' </summary>
    Public mStrTokenJSONResponse
    Public mStrWebApiSvr As String

    Public mStrCertiPath As String
    Public mStrSelloPath As String

    Public mIntSucSis As Int32
    Public mBolOwin As Boolean
    ''' <summary>
    ''' Integer is the same type as Int32, so this field also starts at 0.
    ''' </summary>
    Public mIntSQLTimeOut As Integer

    Public mStrBDWeb As String

    ''' <summary>
    ''' The token holder exists from startup, so its members can be set without creating it first.
    ''' </summary>
    Public clTokenData As New TokenData

    ''' <summary>
    ''' Without an As clause this field is typed Object. Decimal parsing keeps JSON numbers exact:
    ''' 0.1 reads as 0.1D rather than the nearest Double, so money totals do not drift.
    ''' </summary>
    Public JSONDecimalSettings = New JsonSerializerSettings() With {
        .FloatParseHandling = FloatParseHandling.Decimal
    }

    Public mMethod As String
    Public mStrNomL As String
    Public mStrNomC As String
    Public mStrTerminal As String
    Public mStrNumLorvoLor As String
    Public mBolPdvApiServerSignOn As Int32
    Public mStrBDStatCon As String
    Public mStrBDCerConn As String
    Public mStrBDAppConn As String
    Public mIntTimesRunning As Int32
    Public idxSQLiteLoc As Dictionary(Of String, DataRow)
    ''' <summary>
    ''' Both lists exist from startup and start empty, unlike idxSQLiteLoc just before them, which
    ''' is Nothing until assigned.
    ''' </summary>
    Public lstUsoCFDI As New List(Of String)
    Public lstRegimenFiscal As New List(Of String)
    Public mStrAppVtaUri As String = "https://reports-api.example:11200/api"
    Public mStrAppVtaUsr As String = "upload"
    Public BackendPdvLoggerDebugDll As log4net.ILog
    Public uid As String = "sa"
    Public pwd As String = "YOUR_SA_PASSWORD"
    Public mStrHoraCie As String
    Public mDtSaleCloseDate As DateTime
    ''' <summary>
    ''' Both fields start at DateTime.MinValue with Kind Unspecified. A value stored here is not
    ''' marked Utc unless code sets its Kind, for example with DateTime.SpecifyKind.
    ''' </summary>
    Public mStrSaleDateUtc As DateTime
    Public mBolAppStats As Int32
    Public mBolLocReports As Int32
    Public mBolShowLocReports As Int32
    Public mStrTimbradoError As String
    Public mBolRfcOnlyErrorCode As Int32
    Public mStrImpresorRfc As String
    Public mBNFecha As DateTime
    Public mIntCfdiVer As Int32
    Public mStrAppSvrSQL As String
    Public mStrWebSvrSQL As String
    Public mStrSegSvrSQL As String
    Public mStrOpeSvrSQL As String
    Public mStrOpeLic As String
    Public mStrRappiPdvMesero As String
    Public mStrRappiPdvCajero As String
    Public mStrRappiPdvTerminal As String
    Public mStrRappiPdvPrefNomCta As String
    Public mStrRappiPdvTipoVta As String
    Public mIntRappiTermPuertoTcp As Int32
    Public mBolWebOrdersDemo As Int32
    Public mBolSaveUploadRepsFiles As Int32
    Public mBolSaveDailyStats As Int32
    Public mBolRappiPagarCta As Int32
    ''' <summary>
    ''' Declared with As New, so unlike JSONDecimalSettings this field is typed
    ''' JsonSerializerSettings and its members are early-bound. Float parsing is set to Decimal the
    ''' same way. The two are separate instances, so changing one leaves the other as it was.
    ''' </summary>
    Public JSONDecimalRenameSettings As New JsonSerializerSettings() With {
        .FloatParseHandling = FloatParseHandling.Decimal
    }

End Module
