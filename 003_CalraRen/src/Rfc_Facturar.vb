' Checks a customer-supplied sales ticket code before it is invoiced, using a large set of
' instance fields as the shared state between TicketSearch and the helper routines it calls.
' TicketSearch normalises the code to 16 characters and splits it into a branch, a folio, an
' mmddyy date and a check digit. It then applies the date window, compares the check digit, and
' asks the helpers whether the ticket was already invoiced, exists, totals more than zero, has
' products and is not a credit sale. Every refusal sets mDllMsg, sets mBolProcessError, writes a
' log line tagged with StrGUID and Ip, and returns False. Option Compare Text makes the =, <> and
' Like comparisons in this file use text comparison rules.
Option Compare Text
Imports System.Web
Imports System.IO
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Rfc_Facturar

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''' Cadenas de conexión a base de datos ''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private ReadOnly cnnBDWeb As New SqlConnection
    ''' <summary>
    ''' Each connection is created once with the instance, and ReadOnly only stops the reference
    ''' from being replaced. Its connection string can still be assigned while it is closed.
    ''' </summary>
    Private ReadOnly cnnBDRFC As New SqlConnection
    Private ReadOnly cnnBDRFCfactura As SqlConnection = New SqlConnection
    Private ReadOnly cnnBDRFCCiu As SqlConnection = New SqlConnection
    Private ReadOnly cnnBDRFCCli As SqlConnection = New SqlConnection
    Private ReadOnly cnnBDRFCfolio As SqlConnection = New SqlConnection
    Private ReadOnly cnnBDRFCRef As SqlConnection = New SqlConnection
    Private ReadOnly cnnBDRFCIva As SqlConnection = New SqlConnection
    Private strcnnBDWeb As String
    Private strBDWeb As String

    ''''''''''''''''''''''''''''''''''''''''''''''''' 
    '''''' dapters para consultas a base de datos ''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''
    Private ReadOnly dapCveS As New SqlDataAdapter
    ''' <summary>
    ''' Each query topic gets its own adapter, command, reader and SQL text, so an open reader in
    ''' one group never occupies another group's command object.
    ''' </summary>
    Private cmdCveS As New SqlCommand
    Private darCveS As SqlDataReader
    Private strCveS As String
    Private ReadOnly dapUniS As New SqlDataAdapter
    Private cmdUniS As New SqlCommand
    Private darUniS As SqlDataReader
    Private strUniS As String
    Private cmdDatos As New SqlCommand
    Private ReadOnly dapDatos As New SqlDataAdapter    ' Para consultas a Datos
    Private DarDatos As SqlDataReader
    Private strDatos As String
    Private ReadOnly dapParametros As New SqlDataAdapter
    Private cmdParametros As New SqlCommand
    Private darParametros As SqlDataReader
    Private strParametros As String
    Private ReadOnly dapCiudades As New SqlDataAdapter
    Private cmdCiudades As New SqlCommand
    Private darCiudades As SqlDataReader
    Private strCiudades As String
    Private ReadOnly dapFacturas As New SqlDataAdapter
    Private strFacturas As String
    Private ReadOnly dapCli As New SqlDataAdapter
    Private cmdCli As New SqlCommand
    Private darCli As SqlDataReader
    Private strCli As String
    Private ReadOnly dapFolioF As New SqlDataAdapter
    Private cmdFolioF As New SqlCommand
    Private darFolioF As SqlDataReader
    Private strFolioF As String
    Private ReadOnly dapClientes As New SqlDataAdapter
    Private cmdClientes As New SqlCommand
    Private darClientes As SqlDataReader
    Private strClientes As String
    Private ReadOnly dapConceptos As New SqlDataAdapter
    Private cmdConceptos As New SqlCommand
    Private strConceptos As String
    Private darConceptos As SqlDataReader
    Private ReadOnly dapCdx As New SqlDataAdapter
    Private darCdx As SqlDataReader
    Private dasCdx As DataSet = New DataSet
    Private cmdCdx As New SqlCommand
    Private strCdx As String
    Private davCdx As DataView = New DataView
    Private cmdSum As New SqlCommand
    Private strSum As String
    ''' <summary>
    ''' Fixed command text that runs the stored procedure dbo.FolioRfc. ReadOnly keeps the procedure
    ''' name from being changed after construction.
    ''' </summary>
    Private ReadOnly strIncFolio As String = "EXEC dbo.FolioRfc"
    Private cmdFolio As New SqlCommand
    Private strFolio As String
    Private intFolio As Integer
    Private ReadOnly dapIvas As New SqlDataAdapter
    Private cmdIvas As New SqlCommand
    Private darIvas As SqlDataReader
    Private strIvas As String
    ''' <summary>
    ''' Fixed command text that runs the stored procedure dbo.FolioRef. It sits beside cmdRef and
    ''' intRef, just as strIncFolio sits beside cmdFolio and intFolio.
    ''' </summary>
    Private ReadOnly strIncRef As String = "EXEC dbo.FolioRef"
    Private cmdRef As New SqlCommand
    Private intRef As Integer
    ''' <summary>
    ''' Passing False to UTF8Encoding makes any text written with this encoding start without a byte
    ''' order mark.
    ''' </summary>
    Private ReadOnly UTF8withoutBOM As Encoding = New System.Text.UTF8Encoding(False)
    Private cfdiXmlTemp, cfdiXmlTimb As String

    Private t As String

    Private folio As String, concepto As String, subtotal As String, iva As String, total As String, fol As String
    Private id_c As String, rfc As String, nombre As String, cp As String, pais As String
    Private estado As String, municipio As String, colonia As String, noext As String, calle As String, regimen As String, email As String
    Private CfdiBase As String, xsltCadenaoriginal As String, esquemaCFDv3 As String, esquemaCFDv4 As String

    Private cfdiTimTxt As String, totalCFDI As String
    Private strTkt As String, strFec As String, strBKmmddaaaa As String, strNom As String, strDom As String
    Private strNum As String, strCol As String, strCp As String, strCiu As String, strEdo As String
    Private strPai As String, strMun As String, strEma As String, strEma2 As String, strAddenda As String, strAno As String
    Private strFue As String, strDes As String, strReferencia As String, strDocXmlAnt As String, strDocXml As String, strBDRFC As String
    Private strcnnBDRFC As String, strRfc As String, strTip As String, strFechaG As String, strClave As String
    Private strLinea As String, intFolNotaX As Integer, intFactX As Integer
    Private intI As Integer, intDias As Integer
    Private intSum As Integer, intDig As Integer
    Private intK As Integer, intSup As Integer
    Private datFechX As Date, datFecSel As Date
    Private strNombX As String, decTotaX As Decimal
    Private bolErrTransf As Boolean
    Private bolExisteFolio As Boolean, bolExiste As Boolean, strOrder1 As String = "ORDER1.QUE"
    Private strDestino As String, ExisteCarpeta As Boolean, bolExisteCli As Boolean
    Private strPswUsr As Object, strPswSft As Object, strZip As String
    Private strUrl As Object = "http://", intNumIni As Integer, intSsl As Integer, strUniX As String
    Private strSkuX As String, strPtrUlt As String, strPtrCta As String, strPluX As String
    Private strDesX As String, strDesConX As String, strProp As String
    Private strPorcIva As String, strNumSiva As String, strCiuX As String
    Private strEdoX As String, strPaiX As String, strCveCiu As String, strLicencia As String, strEmailX As String
    Private strMensaje As String, strB10 As String, strB40 As String, dblP1 As String
    Private dblP2 As String, dblP3 As String, dblP4 As String, dblB10 As String, strPathUrl As String
    Private strSku As String, strMsg As String, strAsunto As String

    Private strTabIva As String
    Private decExtX As Decimal, decTotIvaX As Decimal, decTotNotX As Decimal, decPropX As Decimal
    Private decAjuTotX As Decimal, decAjuX As Decimal, decCanX As Decimal, decUniX As Decimal
    Private decPropTotX As Decimal, decPorDscX As Decimal
    Private decPropina As Decimal, decSubSiva As Decimal, decTotal As Decimal, decPorDsc As Decimal
    Private ReadOnly claImpTxt As New claseImporteAtexto, claRedondeo As New claseRedondeo
    Private proProc As New Process
    Private bolInter As Boolean, bolSsl As Boolean, bolFac As Boolean
    Private bolExisteTkt As Boolean, datTabla As New DataTable
    Private dr1 As DataRow, intKont As Integer
    ''' <summary>
    ''' The flags start out False and validSchema starts out True, so any code that reads them
    ''' before assigning them gets these values.
    ''' </summary>
    Private objStreamReader As StreamReader, objDesencriptado As Object, flg1 As Boolean = False, flg2 As Boolean = False, validSchema As Boolean = True
    Private okValida As Boolean = False, CfdiXML As New XmlDocument, CFDITimbrado As New XmlDocument, CFDICompleto As New XmlDocument
    ''' <summary>
    ''' Two fixed names, one for production and one for testing. They are plain text keys and
    ''' nothing in this class reads them yet.
    ''' </summary>
    Private ReadOnly prod_endpoint As String = "TimbradoEndpoint_PRODUCCION", test_endpoint As String = "TimbradoEndpoint_TESTING"
    Private strPswBD As String = "YOUR_DB_PASSWORD"
    ''' <summary>
    ''' One Random is created per instance, so repeated draws through NumAle continue a single
    ''' sequence instead of reseeding on each call.
    ''' </summary>
    Private ReadOnly NumAle As New Random
    Private intNumAle As Integer
    Private strFecTkt As String, strFecAct As String, intRegFis As Integer, intMetPag As Integer, intForPag As Integer, intVer As Integer
    Private certificadoSello As String, claveCertSello As String, CertificadoPac As String, ClaveCertPac As String
    Private bolTimbrar As Boolean, bolExisteRegistro As Boolean
    Private decTotIva As Decimal, decCan As Decimal, decUni As Decimal, decExt As Decimal, decIva As Decimal, decPiv As Decimal, decDif As Decimal, decTotSub As Decimal
    Private strCveSat As String, strUniSat As String, strDescripcion As String, strUni As String
    Private strMsgError As String, strStaSku As String, strTabIva2 As String, strCveSatDes As String, strUniSatDes As String
    Private strClaveIva As String, decPorcIva As Decimal, strDesc As String, datFecAut As Date, bolIvaCero As Boolean = False
    Private decUltIva As Decimal = 0D, intUltIva As Integer = 0, decUltPorIva As Decimal = 0D
    Private datFecTkt As Date
    Private decUni2X As Decimal, decDsc2X As Decimal, decSub As Decimal, decDsc As Decimal, decDscUni As Decimal, decSubY As Decimal, decIvaY As Decimal
    Private intTkt As Integer, bolExisteFac As Boolean, mStrXmlPdfFileName As String
    Private bolLeeNotas As Boolean = False
    ''' <summary>
    ''' ReadOnly with an initial value of False, so it stays False for the whole life of the
    ''' instance.
    ''' </summary>
    Private ReadOnly bolBuscaRFC As Boolean = False
    ''' <summary>
    ''' Ip and StrGUID are both String. They are concatenated into every error log line that
    ''' TicketSearch writes, which ties each refusal to a session and a client address.
    ''' </summary>
    Private Ip, StrGUID As String, strBaseTmp As String, strQRCodeImgPath As String
    Private bolOnlinePdfCreate As Boolean
    Private resico As Boolean = False
    Private decIsrRet As Decimal = 0D
    Private decTasaIsrResico As Decimal
    Private valMsg As String
    ''' <summary>
    ''' TicketSearch reads bolCxc and bolErrPag only after Leer_Plus has run, and refuses the ticket
    ''' if either one is True.
    ''' </summary>
    Private bolIepsVersion As Boolean = False, bolCxc As Boolean = False, bolErrPag As Boolean = False


    ''''''''''''''''''''''
    ''' Rfc Web ''''''''''
    ''''''''''''''''''''''
    Private mstrCnnBDRFC As String, mCveRfc As String, mFolX As String, mFecX As String
    Private mDigX As String, mExisteRfc As Boolean, mbolErrCop As Boolean
    Private mPathSvrVta As String, mFeSer As String, mFeRutSel As String, mFeSelPsw As String
    Private mFeRutCer As String, mFeNumCer As String, mFeNumApr As String, mFeAnoApr As String
    Private modDom As String, modCol As String, modCiu As String, modRfc As String, mLugExp As String
    Private modNum As String, modCodPos As String, modMun As String, modInteres As String
    Private modMensaje As String, mDomExe As String, mNumExe As String, mColExe As String
    Private mExpEn As String, mCpExe As String, mMunExe As String, mSvrSmtp As String
    Private mSegSmtp As String, mPtoSmtp As String, mDeEmi As String, mPswEmi As String
    Private mAsuEmi As String, mMsgEmi As String, mVecRfc As String, mUrl As String
    Private modDecIva As Decimal, mUltCli As Integer, mintFolio As Integer, mintRef As Integer
    Private mTab As Integer, mUsuPac As String, mPswPac As String, mRegFis As String, mForPag As String
    Private mMetPag As String, mMetPagDes As String, mCar As String, mMetPagWeb As String
    Private mUsoCfdi As String, mRegFiscalReceptor As String, mDomFiscalReceptor As String, mRegFis2 As String, mForPag2 As String
    Private mMetPag2 As String, mUsoCfdi2 As String
    Private mFeCadOri As String, mFeSelDig As String, mUuid As String, mQrcode As String
    Private mCadOriCerSat As String, mSelloSat As String, mCertSat As String, mFecCert As String
    Private mFeFecDoc As String, modNombreEmpresa As String, modEdo As String, modPai As String
    Private mEdoExe As String, mSisAut As String, mSisDem As String, mCliRfc As String, mCliNom As String
    Private mCliDom As String, mCliCol As String, mCliNum As String, mCliCp As String, mCliCiu As String, mCliEdo As String
    Private mCliMun As String, mCliEma As String, mFeFol As Integer, modintDigFac As Integer, mFolNot As Integer
    Private mdecSubTotal As Decimal, mdecIva As Decimal, mdecTotal As Decimal, modTca As Decimal
    Private modDecPorIva As Decimal, mdecPro As Decimal, mdecDsc As Decimal, mdecSub2 As Decimal, mdecDsc2 As Decimal
    Private modStaRei As String, modImpTxt As String, mNomPac As String, mMail As String, mCliFol As String, mCliCve As String
    Private mCtaPag As String, mCliCurp As String, mCiuExe As String, modAno As String

    ''''''''''''''''''''''''''
    '''''' Rutas de Files''''' 
    ''''''''''''''''''''''''''
    Private mPathBase As String, mPathPdf As String, mPathCfd As String
    ''''''''''''''''''''''''''''''''''''''''' 
    '''''''' Variables flags la prox fac''''' 
    '''''''''''''''''''''''''''''''''''''''''
    Private mFac As String, mFacAnt As String, mFec As String, mCli As String
    Private mcertificadoSello As String, mclaveCertSello As String, mDoc As String
    Private mQrCodeImg As String, modClaveFacManual As String, mSuc As String
    Private modClaveLicencia As String, mstrSvrSql As String, mstrPswSql As String
    Private mArch As String, mArchTemp As String
    Private ReadOnly mStaFac As String = "1"
    Private modDataView As New DataView

    Private mUsoCfdiText As String, mRegFiscalReceptorText As String


    '''''''''''''''''''''''''''''''''' 
    '''''' Falso Out LordaTec''''''''''
    ''''''''''''''''''''''''''''''''''
    Private mBolErr As Boolean
    Private mdatFecOpe As Date
    ''' <summary>
    ''' The maximum ticket age in days that TicketSearch accepts when the month-only flag is off. A
    ''' value of 0 accepts only tickets that are less than one full day old.
    ''' </summary>
    Private mintDias As Integer
    Private mCveSat As String, mUniSat As String, mCtaPred As String, mLugExp2 As String, mMoneda As String, mTipoDeComprobante As String
    Private mRfcPac As String, mTipRel As String, mUuidRel As String
    Private mLoc As String
    Private mVersionBD As String
    ''' <summary>
    ''' Receives the ticket date that TicketSearch decodes from the mmddyy part of the code, for
    ''' example DateSerial(2024, 3, 15) for "031524".
    ''' </summary>
    Private mDatFecTkt As Date, mdecSubtotalx As Decimal
    ''' <summary>
    ''' TicketSearch writes every refusal reason into mDllMsg. It sets mDllStatus only for credit
    ''' sales, to "400", and leaves it unchanged on every other path.
    ''' </summary>
    Private mDllTicket, mDllRFC, mDllNombre, mDllCorreo, mDllFolio, mDllStatus, mDllUUID, mDllMsg, mDllSerie, mdllCc As New String(String.Empty)

    Private txtNom As String, txtDom As String, txtCol As String, txtCp As String, txtEma As String, txtNum As String, txtMun As String, txtCiu As String, txtEdo As String, txtPai As String, txtrfc As String
    Private mStr64Pdf As String, mStr64Xml As String

    Private ReadOnly dapCardex As New SqlDataAdapter
    Private ReadOnly dasCardex As DataSet = New DataSet
    Private strCardex As String
    ''' <summary>
    ''' TicketSearch checks this view's Count after Leer_Plus. An empty view means the ticket has no
    ''' products and is refused.
    ''' </summary>
    Private davCardex As DataView = New DataView

    ''' <summary>
    ''' mBolProcessError starts out False. Every failing path in TicketSearch sets it to True, and
    ''' TicketSearch never sets it back to False.
    ''' </summary>
    Private mTxtNom, mTxtDom, mTxtCol, mTxtCp, mTxtEma, mTxtNum, mTxtMun, mTxtCiu, mTxtEdo, mTxtPai, mTxtRfc, mTxtCurp, mTxtEma2, mTxtCve As String, mBolProcessError As Boolean = False

    Private ReadOnly dapFactura As New SqlDataAdapter
    Private davFactura As DataView = New DataView
    Private dasFactura As DataSet = New DataSet
    Private cmdFactura As New SqlCommand
    Private strRptFactura As String


#Region "SAT Catalogs"

    Dim dtRFCClients As New DataTable, lstRFCClients As New List(Of RfcClientData)

    Private mBolProd As Boolean

    Dim mStrUsoCFDICve, mStrUsoCFDIDesc As String
    Dim dtUsoCFDI As New DataTable()
    ''' <summary>
    ''' Declared without New, so the dictionary is Nothing until something assigns it. It maps a
    ''' string key to a DataRow of the usage table.
    ''' </summary>
    Dim idxUsoCFDI As Dictionary(Of String, DataRow)

    Private dtRegimenFiscal As New DataTable
    ''' <summary>
    ''' Friend makes this lookup readable from any code in the same assembly, not only from this
    ''' class.
    ''' </summary>
    Friend idxRegimenFiscal As Dictionary(Of String, DataRow)

    Private lstUsoCFDI As New List(Of String)
    Private mIntCfdiVer As Integer
#End Region

#Region "Intermedias"

    Private lstRegimenFiscal As New List(Of String)

#End Region

    ''' <summary>
    ''' Returns True only when the code is well formed, inside the date window, passes the check
    ''' digit and the ticket exists, is not yet invoiced, is not zero, has products and is not on
    ''' credit. On False, callers read the reason from mDllMsg.
    ''' </summary>
    Public Function TicketSearch(stTicket As String) As Boolean
        Borrar_Zip()
        Carga_FormatoGrid()
        ' mVecRfc and mintDias are read by the date checks below, and this method never assigns
        ' them. Of the calls made here, only these three run before those checks.
        Leer_Parametros()

        ' Only 13- or 16-character codes are accepted. Every other length is refused before any
        ' part of the code is split out.
        Select Case Len(stTicket)
            Case 13
                ' A 13-character code gets "000" in front, so "0001230315247" becomes
                ' "0000001230315247" and its branch reads as "000".
                strSku = "000" & stTicket
            Case 16
                strSku = stTicket
            Case Else
                mDllMsg = "Número de Ticket no valido"
                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                mBolProcessError = True
                Return False
        End Select

        ' Layout of the 16 characters: 1-3 branch, 4-9 folio, 10-15 ticket date as mmddyy, 16
        ' check digit. For example, "0010001230315247" gives branch 001, folio 000123, date 031524
        ' and digit 7.
        mSuc = Mid(strSku, 1, 3)
        ' The first three characters must be digits. Anything else is rejected before CInt runs.
        If Not mSuc Like "###" Then
            mDllMsg = "Número de Ticket no valido"
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
            mBolProcessError = True
            Return False
        End If
        ' The Like check above guarantees three digits, so "001" converts to 1 for the shared
        ' Vars.mintSuc.
        Vars.mintSuc = CInt(mSuc)
        Try
            ' strSku always has 16 characters at this point, so each Mid call below returns its
            ' full slice.
            mFolX = Mid(strSku, 4, 6)
        Catch ex As Exception
            mFolX = ""
        End Try
        Try
            mFecX = Mid(strSku, 10, 6)
        Catch ex As Exception
            mFecX = ""
        End Try
        Try
            mDigX = Mid(strSku, 16, 1)
        Catch ex As Exception
            mDigX = ""
        End Try

        ' The date "031524" gives mBk = "BK03152024", which is the month and day followed by the
        ' four-digit year.
        Vars.mBk = "BK" & Mid(strSku, 10, 4) & "20" & Mid(strSku, 14, 2)
        ' strFecTkt is the ticket's month followed by its four-digit year, for example "032024".
        ' It is built in the same shape as strFecAct on the next line so that the two can be
        ' compared directly.
        strFecTkt = Mid(strSku, 10, 2) & "20" & Mid(strSku, 14, 2)
        ' StrDup pads a one-digit month with a single "0". March 2024 gives "0" & "3" & "2024" =
        ' "032024", while December gives StrDup(0, "0"), which is "", so the result is "122024".
        strFecAct = StrDup(2 - Len(Now.Month.ToString()), "0") & Now.Month.ToString() & Now.Year.ToString()
        ' DateSerial rolls out-of-range parts forward, so a month of 13 or a day of 32 becomes a
        ' later valid date instead of failing. Non-digit date characters are rejected before
        ' CInt runs.
        If Not mFecX Like "######" Then
            mDllMsg = "Número de Ticket no valido"
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
            mBolProcessError = True
            Return False
        End If
        ' The six characters are read as month, day and year, so "031524" becomes DateSerial(2024,
        ' 3, 15). The year is always taken to be in the 2000s.
        mDatFecTkt = DateSerial(CInt("20" & Mid(mFecX, 5, 2)), CInt(Mid(mFecX, 1, 2)), CInt(Mid(mFecX, 3, 2)))

        ' When the 39th character of mVecRfc is "1", only tickets from the current calendar month
        ' are accepted, however recent they are. Otherwise the day-count window below applies.
        If Mid(mVecRfc, 39, 1) = "1" Then
            If strFecTkt <> strFecAct Then
                mDllMsg = "Solo notas del Mes..."
                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                mBolProcessError = True
                Return False
            End If
        Else
            Try
                ' Counts the days from the ticket's midnight date to the current moment. A ticket
                ' from 15 March that is checked on 18 March gives 3.
                intDias = CInt(DateDiff(DateInterval.Day, DateSerial(CInt("20" & Mid(mFecX, 5, 2)), CInt(Mid(mFecX, 1, 2)), CInt(Mid(mFecX, 3, 2))), Now))
            Catch ex As Exception
                intDias = 0
            End Try
            ' With mintDias = 2, a ticket that is 3 days old is refused, and the message gives the
            ' earliest accepted date, which is today minus 2 days. With mintDias = 0, the message
            ' says only today's tickets are accepted.
            If intDias > mintDias Then
                datFecAut = DateAdd(DateInterval.Day, -mintDias, Now)
                If mintDias = 0 Then
                    mDllMsg = "Sólo notas de hoy... " & datFecAut.Date.ToShortDateString()
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                Else
                    mDllMsg = "Sólo desde " & datFecAut.Date.ToShortDateString()
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                End If
                mBolProcessError = True
                Return False
            End If
        End If

        ' The check digit is computed over the 12 folio and date characters, for example "000123"
        ' & "031524" = "000123031524". It must equal the 16th character.
        intDig = ChecksumEAN13(mFolX & mFecX)
        ' Val returns 0 for a non-digit or empty last character, so such a character matches only
        ' when the computed digit is 0.
        If intDig = Val(mDigX) Then
            ' A False result from Valida_Nota is split by mbolErrCop. If mbolErrCop is False, the
            ' ticket is reported as already invoiced. If it is True, the documents folder is
            ' reported as missing.
            If Not Valida_Nota() Then
                If Not mbolErrCop Then
                    mDllMsg = "Nota ya facturada..."
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                Else
                    mDllMsg = "No existe carpeta docs..."
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                End If
            End If

            Try
                ' "000123" becomes 123. The folio was not checked against a pattern, so non-digit
                ' characters make CInt throw, and intTkt falls back to 0.
                intTkt = CInt(mFolX)
            Catch ex As Exception
                intTkt = 0
            End Try

            ' Leer_TktMul runs after intTkt is set, and bolExisteFac is read right after it
            ' returns. mbolErrCop splits the refusal into the same two messages as the Valida_Nota
            ' check.
            Leer_TktMul()
            If bolExisteFac Then
                If Not mbolErrCop Then
                    mDllMsg = "Ticket ya facturado"
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                Else
                    mDllMsg = "No existe carpeta docs"
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                End If
            End If

            ' Leer_SvrVtas runs before Leer_Ticket. bolExisteTkt and mdecTotal are read only after
            ' Leer_Ticket has returned.
            Leer_SvrVtas()
            Leer_Ticket()
            If bolExisteTkt Then
                ' Only a total of exactly zero is refused here. Any non-zero total moves on to the
                ' product check.
                If mdecTotal = 0 Then
                    mDllMsg = "Ticket en ceros"
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                End If
                ' The three checks that follow run in this order after Leer_Plus: an empty product
                ' view first, then the credit sale flag, then the failed payment read.
                Leer_Plus()
                If davCardex.Count = 0 Then
                    mDllMsg = "Cuenta sin productos"
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                End If
                If bolCxc Then
                    ' This is the only refusal in the method that also sets a status code.
                    mDllStatus = "400"
                    mDllMsg = "Cuenta a credito"
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                End If
                ' A failed payment read cannot rule out a credit sale, so the ticket is refused.
                If bolErrPag Then
                    mDllMsg = "Error leyendo pagos"
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                    Return False
                End If
                ' On success, neither mDllMsg nor mBolProcessError is changed, so they keep
                ' whatever values they had before the call.
                Return True
            Else
                mDllMsg = "No existe el ticket"
                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                mBolProcessError = True
                Return False
            End If
        Else
            ' A check digit mismatch produces the same message as a bad length or a non-digit
            ' branch or date, so callers cannot tell these cases apart from the text.
            mDllMsg = "Número de Ticket no valido"
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
            mBolProcessError = True
            Return False
        End If
    End Function

End Class
