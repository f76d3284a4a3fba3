' Loads the web API's start-up state and provides the shared logging, table, compression and
' extraction helpers. ReadCFGJSONFile runs first: it points log4net at the Logs folder, creates
' the loggers, then calls ReadParamsDB to fill the module-wide server names, licences and flags
' from the SQLite parameter row, lets the JSON config file override some of them, and builds every
' connection string from those values. Later calls depend on that order, because WriteErrorLog and
' the other log writers use the loggers it creates, and the connection strings only exist once it
' has run. The extraction helpers unpack archives bundled with the library, using z7za.exe from
' CurrentDir, into the documents folder mPathDocsPdv.
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Web
Imports log4net
Imports Newtonsoft.Json

Public Partial Module SubsFunc_Generic


    ''' <summary>
    ''' Contains no Await, so all its work finishes before the Task is returned, and callers can
    ''' read .Result directly. If CreateSQLiteDatabase returns False, none of the branches below
    ''' runs and the function ends with the default result False, without setting mDllMsg.
    ''' </summary>
    Public Async Function ReadCFGJSONFile(Optional Sp As Boolean = False, Optional sFileName As String = "", Optional argus As Boolean = False) As Task(Of Boolean)
        ' The folder and the four file-name properties are set before Configure, so appenders in
        ' the XML config that use these property names resolve to files under mPathDocsPdv\Logs.
        Directory.CreateDirectory(mPathDocsPdv & "Logs")
        log4net.GlobalContext.Properties("LogFileName") = mPathDocsPdv & "Logs\WebApi_Pdv.log"
        log4net.GlobalContext.Properties("LogFileNameError") = mPathDocsPdv & "Logs\WebApi_Pdv_Error.log"
        log4net.GlobalContext.Properties("LogFileNameDebug") = mPathDocsPdv & "Logs\WebApi_Pdv_Debug.log"
        log4net.GlobalContext.Properties("LogFileNameRappi") = mPathDocsPdv & "Logs\WebApi_Pdv_Rappi.log"
        If Not String.IsNullOrEmpty(sFileName) Then
            ' Only callers that pass a name get the ErrorToSend file, in its own subfolder
            ' Logs\<name>\.
            log4net.GlobalContext.Properties("ErrorLogToSend") = mPathDocsPdv & "Logs\" & sFileName & "\ErrorToSend.log"
        End If

        ' Re-reads the XML configuration on every call, so each call to ReadCFGJSONFile rebuilds
        ' the appenders with the paths just set.
        log4net.Config.XmlConfigurator.Configure()
        logger = LogManager.GetLogger("LordaTec_Pdv_Appender")
        RappiLoggerDll = LogManager.GetLogger("LordaTec_Rappi")

        ' If this logger cannot be created, the error goes straight to a plain-text file, because
        ' WriteErrorLog needs this logger to work.
        Try
            LordaTec_ErrorToSendLogger = LogManager.GetLogger("ErrorLogAppender")
        Catch ex As Exception
            Directory.CreateDirectory(mPathDocsPdv & "Logs")
            Dim ldate = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss:ffff")
            Dim sw As StreamWriter = New StreamWriter(mPathDocsPdv & "Logs\WebApi_Pdv_Error_NotLogger.log", True)
            sw.WriteLine("<<- " & ldate & " ->> SessionID: " & mStrGUID & " -- " & mIp & " -- Error : " & ex.Message)
            sw.Close()
        End Try

        Try

            Try
                ' GetEntryAssembly returns Nothing when the library is loaded by a host without a
                ' managed entry point, as under ASP.NET. mBolOwin is True only for a self-hosted
                ' process. Later paths read CurrentDir when it is True and HttpContext when it is
                ' False.
                Dim j As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
                If IsNothing(j) Then
                    mBolOwin = False
                    ' Exit Try leaves only this inner block; the code continues at the SQLite
                    ' set-up below.
                    Exit Try
                End If

                j.GetName()

                mBolOwin = True

            Catch ex As Exception
                mBolOwin = False
            End Try

            If CreateSQLiteDatabase(Sp) Then

                ' ReadParamsDB fills mStrPdvSvrSQL, mStrPdvLic and the other server names first;
                ' the JSON file below then overrides the POS server and licence.
                If ReadParamsDB() Then
                    Directory.CreateDirectory(mPathDocsPdv & "Cfg")
                    If File.Exists(mPathCfgFile) Then
                        Dim aFileName As String = mPathCfgFile
                        Dim jsonString As String = File.ReadAllText(aFileName)
                        Dim res As CfgJSONData = JsonConvert.DeserializeObject(Of CfgJSONData)(jsonString, JSONDecimalSettings)

                        mStrPdvSvrSQL = res.pdvsqlserver
                        mStrPdvLic = res.licencia

                        ' The file holds the API URL, user and password as AES-CBC text, which is
                        ' decrypted here.
                        mStrApiServer = AesEncryption.Decrypt_CBC(res.APISvrUrl)
                        mStrApiUser = AesEncryption.Decrypt_CBC(res.APIUsername)
                        mStrApiPasswd = AesEncryption.Decrypt_CBC(res.APIPassword)

                        ' In VB a string compared "= Nothing" is also True for "", so both an
                        ' empty and a missing decrypted value fall back to the built-in default.
                        If mStrApiServer = Nothing Then mStrApiServer = "https://reports-api.example:11200/api"
                        If mStrApiUser = Nothing Then mStrApiUser = "upload"
                        If mStrApiPasswd = Nothing Then mStrApiPasswd = mStrReportsPasswordRead

                    Else
                        ' With no config file, a default one is written: the local host's
                        ' SQLExpress instance on port 1433, a placeholder licence and encrypted
                        ' API defaults. The values read by ReadParamsDB stay in effect, and
                        ' loading carries on. A failed write is only logged.
                        mDllMsg = "No existe archivo " & mPathCfgFile & ", creando con valores por defecto."
                        bolReadURLTxt = False
                        Dim strJsonText As String = JsonConvert.SerializeObject(New CfgJSONData() With {.pdvsqlserver = Dns.GetHostName.ToString & "\SQLExpress,1433", .licencia = "000999", .APISvrUrl = AesEncryption.Encrypt_CBC("https://reports-api.example:11200/api"), .APIUsername = AesEncryption.Encrypt_CBC("upload"), .APIPassword = AesEncryption.Encrypt_CBC(mStrReportsPasswordRead)}, Formatting.Indented).ToString()
                        Try
                            Using _WriteText As StreamWriter = New StreamWriter(mPathCfgFile, False, System.Text.Encoding.UTF8)
                                _WriteText.Write(strJsonText)
                            End Using
                        Catch ex As Exception
                            WriteErrorLog("Create blank " & mPathCfgFile & " - " & ex.Message, False)
                        End Try
                    End If

                    ' The year selects the yearly databases BDRfc and BDAnv. On 1 January the
                    ' previous year's number is used.
                    mStrYear = DateTime.Now.Year.ToString
                    If DateTime.Now.ToString("dd-MM") = "01-01" Then mStrYear = (CInt(mStrYear) - 1).ToString

                    ' For example, licence "000123" gives the database name "BDRfc_000123_<year>".
                    ' mStrRfcLic and mStrRfcSvrSQL come from ReadParamsDB.
                    mStrBDRfc = "BDRfc_" & mStrRfcLic & "_" & mStrYear
                    ' Each database can live on its own server from the parameter row. These
                    ' strings carry their login inline, while BDCer, BDStat and BDApp below take
                    ' uid and pwd instead.
                    mStrBDRfcConn = "Server=" & mStrRfcSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=" & mStrBDRfc & ";Connection Timeout=" & mIntSQLTimeOut

                    mStrBDWebConn = "Server=" & mStrPdvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDWeb;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDPdvConn = "Server=" & mStrPdvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDPdv;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDSvcConn = "Server=" & mStrSvcSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDSvc;Connection Timeout=" & mIntSQLTimeOut

                    ' Points at the same BDPdv database as mStrBDPdvConn.
                    mStrSucVtConn = "Server=" & mStrPdvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDPdv;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDDatConn = "Server=" & mStrSvcSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDDat;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDDelConn = "Server=" & mStrDelSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDDel;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDAnv = "BDAnv_" & mStrAnvLic & "_" & mStrYear

                    mStrBDAnvConn = "Server=" & mStrAnvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=" & mStrBDAnv & ";Connection Timeout=" & mIntSQLTimeOut

                    mStrBDCerConn = "Server=" & mStrCerSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDCer;Connection Timeout=" & mIntSQLTimeOut
                    mStrBDStatCon = "Server=" & mStrSvcSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDStat;Connection Timeout=" & mIntSQLTimeOut
                    mStrBDAppConn = "Server=" & mStrAppSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDApp;Connection Timeout=" & mIntSQLTimeOut

                    Try

                        ' Self-hosted: files are found next to the library. Otherwise the site's
                        ' physical root is used; the second assignment replaces the MapPath
                        ' result.
                        If mBolOwin Then

                            mPathMVCFiles = CurrentDir & "\"
                        Else

                            mPathMVCFiles = HttpContext.Current.Server.MapPath(".")
                            mPathMVCFiles = HttpContext.Current.Request.PhysicalApplicationPath.ToString()


                        End If

                    Catch ex As Exception
                        ' Reached when there is no current HttpContext or request. The fallback is
                        ' CurrentDir, and the error is logged.
                        mPathMVCFiles = CurrentDir & "\"
                        WriteErrorLog("MVCFiles 2 - " & ex.Message, False)
                    End Try

                    ' Success is only reported here, after both the parameters and the connection
                    ' strings are in place.
                    bolReadURLTxt = True
                    Return True

                Else
                    mDllMsg = "Error en lectura de " & mPathCfgFile
                    bolReadURLTxt = False
                    Return False
                End If

            End If

        Catch ex As Exception
            ' Any exception here, including bad JSON or a failed decryption, returns False with
            ' the same message. It is not logged.
            mDllMsg = "Error en lectura de " & mPathCfgFile
            bolReadURLTxt = False
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the row with suc = 0 of WebAPI_Pdv_Prm into the module-wide settings. The result is
    ''' True only when that row exists. The branch table and the report list are loaded even when
    ''' the row is missing.
    ''' </summary>
    Public Function ReadParamsDB(Optional bolpdvapi As Boolean = False) As Boolean

        Try
            ' Columns are read by position, not by name, so the table's column order is the
            ' contract. Inserting a column shifts every later value.
            Dim str_sql As String = "SELECT * FROM WebAPI_Pdv_Prm WHERE suc = 0"

            Using sQLiteConnection As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Using sqlCMD As New SQLiteCommand(str_sql, sQLiteConnection)

                    sQLiteConnection.Open()

                    Using sQLiteDataReader As SQLiteDataReader = sqlCMD.ExecuteReader()

                        ' With no row, ReadParamsDB is never set, so the function returns False
                        ' while the previous values stay as they were.
                        If sQLiteDataReader.HasRows Then

                            ' Should more than one row match, each one overwrites the values, and
                            ' the last row read wins.
                            While sQLiteDataReader.Read()

                                mStrPdvSvrSQL = sQLiteDataReader.ReadStringOrEmpty(1).Trim
                                mStrPdvLic = sQLiteDataReader.ReadStringOrEmpty(2).Trim
                                mStrPdvMesero = sQLiteDataReader.ReadStringOrEmpty(3).Trim
                                mStrPdvCajero = sQLiteDataReader.ReadStringOrEmpty(4).Trim
                                mStrPdvTerminal = sQLiteDataReader.ReadStringOrEmpty(5).Trim
                                mStrPdvPrefNomCta = sQLiteDataReader.ReadStringOrEmpty(6).Trim
                                mIntFolPaypal = sQLiteDataReader.ReadIntegerOrZero(7)
                                mStrPdvTipoVta = sQLiteDataReader.ReadStringOrEmpty(8).Trim

                                mStrGiftCardGroup = sQLiteDataReader.ReadStringOrEmpty(9).Trim
                                mStrGiftCardStore = sQLiteDataReader.ReadStringOrEmpty(10).Trim
                                mStrGiftCardName = sQLiteDataReader.ReadStringOrEmpty(11).Trim

                                mStrRewardGroup = sQLiteDataReader.ReadStringOrEmpty(12).Trim
                                mStrRewardCategory = sQLiteDataReader.ReadStringOrEmpty(13).Trim
                                mStrRewardStore = sQLiteDataReader.ReadStringOrEmpty(14).Trim
                                mStrRewardCashier = sQLiteDataReader.ReadStringOrEmpty(15).Trim
                                mStrRewardFolio = sQLiteDataReader.ReadStringOrEmpty(16).Trim
                                mStrRewardNote = sQLiteDataReader.ReadStringOrEmpty(17).Trim

                                mStrPdvSucursal = sQLiteDataReader.ReadStringOrEmpty(18).Trim

                                mStrVipSvrSQL = sQLiteDataReader.ReadStringOrEmpty(19).Trim
                                mStrVipLic = sQLiteDataReader.ReadStringOrEmpty(20).Trim

                                mStrCerSvrSQL = sQLiteDataReader.ReadStringOrEmpty(21).Trim
                                mStrCerLic = sQLiteDataReader.ReadStringOrEmpty(22).Trim

                                mStrRfcSvrSQL = sQLiteDataReader.ReadStringOrEmpty(23).Trim
                                mStrRfcLic = sQLiteDataReader.ReadStringOrEmpty(24).Trim

                                mIntInstanciasPdv = sQLiteDataReader.ReadIntegerOrZero(25)

                                mIntGiftCardPOST = sQLiteDataReader.ReadIntegerOrZero(26)
                                mStrGiftCardCashier = sQLiteDataReader.ReadStringOrEmpty(27).Trim
                                mStrGiftCardPayPlu = sQLiteDataReader.ReadStringOrEmpty(28).Trim
                                mStrGiftCardPos = sQLiteDataReader.ReadStringOrEmpty(29).Trim
                                mStrGiftCardPrefix = sQLiteDataReader.ReadStringOrEmpty(30).Trim
                                mIntGiftCardFolioPaypal = sQLiteDataReader.ReadIntegerOrZero(31)
                                mStrGiftCardCertPlu = sQLiteDataReader.ReadStringOrEmpty(32).Trim

                                mIntReportsSucName = sQLiteDataReader.ReadIntegerOrZero(33)
                                mStrReportsSucName = sQLiteDataReader.ReadStringOrEmpty(34).Trim

                                mStrSvcSvrSQL = sQLiteDataReader.ReadStringOrEmpty(35).Trim

                                mStrNombreFiscal = sQLiteDataReader.ReadStringOrEmpty(36).Trim
                                mStrImpresorReportes = sQLiteDataReader.ReadStringOrEmpty(37).Trim

                                mIntPDFReports = sQLiteDataReader.ReadStringOrEmpty(38).Trim
                                mIntReportsSucBdPdv = sQLiteDataReader.ReadIntegerOrZero(39)
                                mIntSQLTimeOut = sQLiteDataReader.ReadIntegerOrZero(40)

                                mStrAnvSvrSQL = sQLiteDataReader.ReadStringOrEmpty(41).Trim
                                mStrAnvLic = sQLiteDataReader.ReadStringOrEmpty(42).Trim

                                mStrReportsVector = sQLiteDataReader.ReadStringOrEmpty(43).Trim

                                mStrNumLorvoLor = sQLiteDataReader.ReadStringOrEmpty(44).Trim

                                mStrGeneratedReportsVector = sQLiteDataReader.ReadStringOrEmpty(45).Trim

                                ' The yes/no settings are stored as integer columns and read as
                                ' integers.
                                mBolAllReports = sQLiteDataReader.ReadIntegerOrZero(46)
                                mBolUploadReports = sQLiteDataReader.ReadIntegerOrZero(47)

                                mBolCloudReportServer = sQLiteDataReader.ReadIntegerOrZero(48)

                                mBolUploadReportsPdf = sQLiteDataReader.ReadIntegerOrZero(49)

                                mBolArgusReports = sQLiteDataReader.ReadIntegerOrZero(50)
                                mStrArgusVecSub = sQLiteDataReader.ReadStringOrEmpty(51).Trim
                                mStrArgusVtaTip = sQLiteDataReader.ReadStringOrEmpty(52).Trim

                                mBolArgusRep05Otros = sQLiteDataReader.ReadIntegerOrZero(53)

                                mBolRptPdfGen = sQLiteDataReader.ReadIntegerOrZero(54)

                                mStrDelSvrSQL = sQLiteDataReader.ReadStringOrEmpty(55).Trim
                                mStrRappiStoreId = sQLiteDataReader.ReadStringOrEmpty(56).Trim
                                mStrRappiPagoPlu = sQLiteDataReader.ReadStringOrEmpty(57).Trim
                                mBolRappiPagarCta = sQLiteDataReader.ReadIntegerOrZero(58)
                                mStrRappiPdvMesero = sQLiteDataReader.ReadStringOrEmpty(59).Trim
                                mStrRappiPdvCajero = sQLiteDataReader.ReadStringOrEmpty(60).Trim
                                mStrRappiPdvTerminal = sQLiteDataReader.ReadStringOrEmpty(61).Trim
                                mStrRappiPdvPrefNomCta = sQLiteDataReader.ReadStringOrEmpty(62).Trim
                                mStrRappiPdvTipoVta = sQLiteDataReader.ReadStringOrEmpty(63).Trim

                                mIntRappiTermPuertoTcp = sQLiteDataReader.ReadIntegerOrZero(64)
                                mBolUseOTPPass = sQLiteDataReader.ReadIntegerOrZero(65)
                                ' Column 66 is skipped here, as are columns 80, 81, 83 to 85 and
                                ' 87 below.
                                mIntCfdiVer = sQLiteDataReader.ReadIntegerOrZero(67)
                                mStrImpresorRfc = sQLiteDataReader.ReadStringOrEmpty(68).Trim
                                mStrOpeSvrSQL = sQLiteDataReader.ReadStringOrEmpty(69).Trim
                                mStrOpeLic = sQLiteDataReader.ReadStringOrEmpty(70).Trim
                                mStrSegSvrSQL = sQLiteDataReader.ReadStringOrEmpty(71).Trim
                                mStrWebSvrSQL = sQLiteDataReader.ReadStringOrEmpty(72).Trim
                                mBolSaveUploadRepsFiles = sQLiteDataReader.ReadIntegerOrZero(73)
                                mStrAppSvrSQL = sQLiteDataReader.ReadStringOrEmpty(74).Trim
                                mBolWebOrdersDemo = sQLiteDataReader.ReadIntegerOrZero(75)
                                mBolPdvApiServerSignOn = sQLiteDataReader.ReadIntegerOrZero(76)
                                mBolLocReports = sQLiteDataReader.ReadIntegerOrZero(77)
                                mBolShowLocReports = sQLiteDataReader.ReadIntegerOrZero(78)
                                mBolSaveDailyStats = sQLiteDataReader.ReadIntegerOrZero(79)
                                mBolAppStats = sQLiteDataReader.ReadIntegerOrZero(82)
                                mIntTimesRunning = sQLiteDataReader.ReadIntegerOrZero(86)
                                mBolRfcOnlyErrorCode = sQLiteDataReader.ReadIntegerOrZero(88)

                            End While

                            ' Set only after at least one row was read.
                            ReadParamsDB = True

                        End If
                    End Using
                    sQLiteConnection.Close()
                End Using
            End Using


            ' Has its own Try, so a failure here loses only the branch list, not the parameters
            ' read above. dtSucursales is replaced by an empty table first, so after a failure it
            ' is empty rather than stale.
            Try
                dtSucursales = New DataTable
                str_sql = "SELECT * FROM sucursales Order by Id"
                Using m_dbConnection As New SQLiteConnection(mStrSQLiteDataDBConnString)
                    Dim da As New SQLiteDataAdapter(str_sql, m_dbConnection)
                    da.Fill(dtSucursales)
                End Using

                ' The index is keyed by column 1. With no rows it is not rebuilt and keeps its
                ' previous contents.
                If dtSucursales.Rows.Count > 0 Then
                    idxSucursales = SubsFunc_Generic.BuildIndex(dtSucursales, 1)
                End If
            Catch ex As Exception
            End Try

            'Crear lista de reportes posibles.
            CreateReportsList()

        Catch ex As Exception
            ' Goes through WriteErrorLog's fallback file if the loggers are not available.
            WriteErrorLog("ReadParamsDB - " & ex.Message, False)
            logger.Error("Logger ReadParamsDB", ex)
            ReadParamsDB = False
        End Try

    End Function

    ''' <summary>
    ''' Builds the fixed catalogue of the 11 report numbers. Each value is {two-digit code, title}.
    ''' Both dictionaries get the same entries, inserted in ascending key order from the
    ''' SortedDictionary.
    ''' </summary>
    Public Sub CreateReportsList()
        Try
            Dim SortedDictionaryReportsInt = New SortedDictionary(Of Integer, String())()

            SortedDictionaryReportsInt(1) = {"01", "Ventas por supercategoria"}
            SortedDictionaryReportsInt(4) = {"04", "Ventas por hora"}
            SortedDictionaryReportsInt(5) = {"05", "Ventas por clasificación"}
            SortedDictionaryReportsInt(10) = {"10", "Alto movimiento plus por importe"}
            SortedDictionaryReportsInt(14) = {"14", "Auditoria de cuentas"}
            SortedDictionaryReportsInt(16) = {"16", "Cortesias y descuentos"}
            SortedDictionaryReportsInt(17) = {"17", "Cancelaciones"}
            SortedDictionaryReportsInt(26) = {"26", "Ventas por tipo"}
            SortedDictionaryReportsInt(27) = {"27", "Ventas del dia"}
            SortedDictionaryReportsInt(98) = {"98", "Ventas por sucursal"}
            SortedDictionaryReportsInt(99) = {"99", "Estadistica de ventas"}

            ' The old dictionary objects are emptied before being replaced, so any code still
            ' holding them sees no reports.
            mDicReportsInt.Clear()
            mDicGeneratedReportsInt.Clear()

            ' ToDictionary makes two separate dictionaries, but both hold the same String()
            ' arrays. Changing an array element through one dictionary shows in the other; adding
            ' or removing a key does not.
            mDicReportsInt = SortedDictionaryReportsInt.[Select](Function(x) x).ToDictionary(Function(p) p.Key, Function(p) p.Value)
            mDicGeneratedReportsInt = SortedDictionaryReportsInt.[Select](Function(x) x).ToDictionary(Function(p) p.Key, Function(p) p.Value)


        Catch ex As Exception
            WriteErrorLog("Error creating reportslist - " & ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Maps CStr of the key column to its row, for lookups without scanning. If keys repeat, the
    ''' later row overwrites the earlier one. Keys are compared exactly (case and spaces count),
    ''' which is why catalogue tables are trimmed first. The rows are the table's own objects, not
    ''' copies.
    ''' </summary>
    Public Function BuildIndex(ByVal table As DataTable, ByVal keyColumnIndex As Integer) As Dictionary(Of String, DataRow)

        Dim index As New Dictionary(Of String, DataRow)(table.Rows.Count)
        For Each row As DataRow In table.Rows
            index(CStr(row(keyColumnIndex))) = row
        Next
        BuildIndex = index


    End Function

    ''' <summary>
    ''' Writes to the main logger at Warn or Error, then always at Error to the error-to-send
    ''' logger, whatever warn says. If either call throws, for example before ReadCFGJSONFile has
    ''' created the loggers, the message is appended to WebApi_Pdv_Error_NotLogger.log with the
    ''' session id and the caller's address.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal str As String, Optional warn As Boolean = False, Optional ex1 As Exception = Nothing)
        Try

            If warn = True Then
                logger.Warn(str, ex1)
            Else
                logger.Error(str, ex1)
            End If

            LordaTec_ErrorToSendLogger.Error(str, ex1)
        Catch ex As Exception
            Directory.CreateDirectory(mPathDocsPdv & "Logs")
            Dim ldate = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss:ffff")
            Dim sw As StreamWriter = New StreamWriter(mPathDocsPdv & "Logs\WebApi_Pdv_Error_NotLogger.log", True)
            sw.WriteLine("<<- " & ldate & " ->> SessionID: " & mStrGUID & " -- " & mIp & " -- Msg: " & str & " -- Error : " & ex.Message)
            sw.Close()
        End Try

    End Sub

    Public Sub WriteLog(ByVal str As String, Optional rr As Integer = 0, Optional ByVal ex As Exception = Nothing)

        logger.Info(str)

    End Sub

    Public Sub WriteDebugLog(ByVal str As String)
        logger.Debug(str)
    End Sub

    ''' <summary>
    ''' Appends to one file per day under Logs\VtaxSuc. Every call also deletes any .log there last
    ''' written more than 31 whole days ago. A failed delete is ignored, and other failures are
    ''' logged.
    ''' </summary>
    Public Sub WriteVtaXSucLog(ByVal str As String)

        Try

            Directory.CreateDirectory(mPathDocsPdv & "Logs\VtaxSuc")

            Dim ldate = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss:ffff")
            Dim sw As StreamWriter = New StreamWriter(mPathDocsPdv & "Logs\VtaxSuc\VtaxSuc " & DateTime.Now.ToString("yyyy-MM-dd") & ".log", True)

            sw.WriteLine("<<- " & ldate & " ->> " & str)
            sw.Close()

            'Borrar Old Files
            Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(mPathDocsPdv & "Logs\VtaxSuc")

            For Each finfo As IO.FileInfo In di.GetFiles("*.log")
                ' TimeSpan.Days counts whole days, so a file goes once it is at least 32 days old.
                If (Now - finfo.LastWriteTime).Days > 31 Then
                    Try
                        finfo.Delete()
                    Catch ex As Exception
                    End Try
                End If
            Next

        Catch ex As Exception
            WriteErrorLog("WriteVtaXSucLog - " & ex.Message, False)
        End Try



    End Sub

    ''' <summary>
    ''' Overwrites the file (append False) with a timestamp line followed by the text, creating the
    ''' folder first. Every failure is ignored.
    ''' </summary>
    Public Sub WriteLogFile(ByVal strFileName As String, ByVal strW As String)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(strFileName))
            Dim ldate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fffffff")
            Dim sw As StreamWriter = New StreamWriter(strFileName, False)
            sw.WriteLine(ldate & vbCrLf & strW)
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same as WriteLogFile but writes only the text, with no timestamp line.
    ''' </summary>
    Public Sub WriteErrorDataFile(ByVal strFileName As String, ByVal strW As String)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(strFileName))
            Dim ldate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fffffff")
            Dim sw As StreamWriter = New StreamWriter(strFileName, False)
            sw.Write(strW)
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Levels 0 to 4 map to Debug through Fatal on the Rappi logger. The exception is attached only
    ''' at 3 and 4, and any other level writes nothing.
    ''' </summary>
    Public Sub WriteRappiLog(ByVal strMsg As String, ByVal intLevel As Integer, Optional ex1 As Exception = Nothing)

        Try
            Select Case intLevel
                Case 0
                    RappiLoggerDll.Debug(strMsg)
                Case 1
                    RappiLoggerDll.Info(strMsg)
                Case 2
                    RappiLoggerDll.Warn(strMsg)
                Case 3
                    RappiLoggerDll.[Error](strMsg, ex1)

                Case 4
                    RappiLoggerDll.Fatal(strMsg, ex1)

            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Changes the given table in place and returns that same table. In string columns, DBNull
    ''' becomes "" and other values are trimmed. Rows that were unchanged become Modified.
    ''' </summary>
    Public Function Trim_Datatable(dt As DataTable) As DataTable
        For Each dr As DataRow In dt.Rows
            For Each dc As DataColumn In dt.Columns
                If dc.DataType Is System.Type.GetType("System.String") Then
                    If IsDBNull(dr(dc.ColumnName)) Then
                        dr(dc.ColumnName) = ""
                    Else
                        dr(dc.ColumnName) = dr(dc.ColumnName).trim
                    End If
                End If
            Next
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Encoding as ASCII turns every non-ASCII character into "?", so "Comida fría" comes back as
    ''' "Comida fr?a". Closing the GZipStream writes the gzip trailer, and ToArray still works on
    ''' the closed MemoryStream.
    ''' </summary>
    Public Function CompressString(text As String) As Byte()
        Dim buffer() As Byte = System.Text.Encoding.ASCII.GetBytes(text)
        Dim ms As New MemoryStream()

        Dim zs As New System.IO.Compression.GZipStream(ms,
                          System.IO.Compression.CompressionMode.Compress)
        zs.Write(buffer,
           0, buffer.Length)
        zs.Close()

        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Reverses CompressString. StreamReader decodes as UTF-8, which reads ASCII bytes unchanged.
    ''' </summary>
    Public Function DecompressString(data As Byte()) As String

        Dim ms As New MemoryStream(data, False)
        Dim zs As New System.IO.Compression.GZipStream(ms,
                            System.IO.Compression.CompressionMode.Decompress)
        Dim sr As New StreamReader(zs)
        Dim text As String = sr.ReadToEnd()
        zs.Close()

        Return text
    End Function

    ''' <summary>
    ''' Counts seconds from 1970-01-01 00:00 to dteDate as plain clock values, with no time-zone
    ''' conversion. One hour is taken off when the local zone has DST at that date. For example,
    ''' 1970-01-02 00:00 outside DST gives "86400".
    ''' </summary>
    Public Function TimeToUnix(ByVal dteDate As Date) As String
        If dteDate.IsDaylightSavingTime = True Then 'if time is daylightsaving add an hour (or minus an hour depends on your time zone)
            dteDate = DateAdd(DateInterval.Hour, -1, dteDate)
        End If
        TimeToUnix = DateDiff(DateInterval.Second, #1/1/1970#, dteDate)
    End Function

    ''' <summary>
    ''' The reverse of TimeToUnix: it adds the seconds to 1970-01-01 and adds the hour back when the
    ''' result falls in DST. Val returns 0 for text that is not a number, so such input gives
    ''' 1970-01-01.
    ''' </summary>
    Public Function UnixToTime(ByVal strUnixTime As String) As DateTime
        Dim dteDate As Date = DateAdd(DateInterval.Second, Val(strUnixTime), #1/1/1970#)
        If dteDate.IsDaylightSavingTime = True Then 'if time is daylightsaving add an hour (or minus an hour depends on your time zone)
            dteDate = DateAdd(DateInterval.Hour, 1, dteDate)
        End If
        UnixToTime = dteDate
    End Function

    ''' <summary>
    ''' Unpacks the bundled reps.zip into a new GUID folder under Reps, then copies every file in
    ''' its reps subfolder into Reps\Rpt, overwriting old copies. A failed copy of a single file is
    ''' only logged and still counts as success. A failed extraction or a failed removal of the
    ''' temporary folder returns False.
    ''' </summary>
    Public Function CheckRPTFiles() As Boolean

        Dim bolRet As Boolean = False

        Try
            Dim pdvPath As String = mPathDocsPdv & "Reps\Rpt"
            Dim strCompressedFile As String
            Try
                If String.IsNullOrEmpty(CurrentDir) Then
                    ' CodeBase is a file URI; Uri.LocalPath turns the folder part back into a
                    ' Windows path.
                    CurrentDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
                    CurrentDir = (New Uri(CurrentDir)).LocalPath
                End If

            Catch ex As Exception
                Return False
            End Try

            Try

                ' A self-hosted process finds the archive next to the library; under ASP.NET it
                ' sits in the site's bin folder.
                If mBolOwin Then
                    strCompressedFile = CurrentDir & "\reps.zip"
                Else
                    strCompressedFile = HttpContext.Current.Request.PhysicalApplicationPath.ToString() & "bin\reps.zip"
                End If
            Catch ex As Exception
                strCompressedFile = CurrentDir & "\reps.zip"
            End Try

            Dim _mPathTmpA As String = mPathDocsPdv & "Reps\" & System.Guid.NewGuid.ToString()

            Directory.CreateDirectory(pdvPath)
            Directory.CreateDirectory(_mPathTmpA)

            ' True only means z7za ran, not that it succeeded. If the reps folder was not
            ' produced, GetFiles throws and the result stays False.
            If Extract7zLocal(strCompressedFile, _mPathTmpA) Then

                Try
                    Dim di As New IO.DirectoryInfo(_mPathTmpA & "\reps")
                    Dim aryFi As IO.FileInfo() = di.GetFiles()
                    Dim fi As IO.FileInfo

                    For Each fi In aryFi

                        Try
                            File.Copy(fi.FullName, pdvPath & "\" & fi.Name, True)
                        Catch ex As Exception
                            WriteErrorLog("CheckRPTFiles Copy - " & ex.Message & " ==> ", False)
                            WriteErrorLog("CheckRPTFiles Copy - " & fi.FullName & " - - " & pdvPath & "\" & fi.Name, False)
                        End Try

                    Next

                    bolRet = True

                Catch ex As Exception
                    WriteErrorLog("CheckRPTFiles GetFiles - " & ex.Message, False)
                End Try


            End If

            Try
                Directory.Delete(_mPathTmpA, True)
            Catch ex As Exception
                WriteErrorLog("CheckRPTFiles Delete - " & ex.Message, False)
                bolRet = False
            End Try


        Catch ex As Exception
            WriteErrorLog("CheckRPTFiles - " & ex.Message, False)
            bolRet = False
        End Try

        Return bolRet

    End Function

    ''' <summary>
    ''' Wraps _7zUn7zLocal so that an exception becomes a logged False.
    ''' </summary>
    Public Function Extract7zLocal(ByVal strZipname As String, ByVal strTargetDir As String, Optional strFiles As String = "") As Boolean
        Try
            Extract7zLocal = _7zUn7zLocal(strZipname, strTargetDir, strFiles)
        Catch ex As Exception
            WriteErrorLog("Extract7z - " & ex.Message, False)
            Extract7zLocal = False
        End Try
    End Function

    ''' <summary>
    ''' Returns False without logging when z7za.exe is not in CurrentDir. Otherwise it returns True
    ''' once the process has run, whatever the exit code. The code is left in mExitCode, and the
    ''' output in mStr7zMsg and mStr7zMsgError.
    ''' </summary>
    Public Function _7zUn7zLocal(ByVal strFile As String, ByVal strDest As String, Optional strFiles As String = "") As Boolean
        Try

            If Not File.Exists(CurrentDir & "\z7za.exe") Then
                Return False
            End If

            Dim p As New Process()
            Dim strArguments As String
            mStr7zMsg = String.Empty
            mStr7zMsgError = String.Empty
            Directory.CreateDirectory(mPathDocsPdv & "tmpBD")
            ' For example, strFile C:\a.zip and strDest C:\t give: -y -bb3 x -r "C:\a.zip"
            ' -o"C:\t". strFiles is appended as it is, so a file filter must start with a space.
            strArguments = "-y -bb3 x -r """ & strFile & """ -o""" & strDest & """" & strFiles

            'Extraer archivo con 7zip
            p.StartInfo.Arguments = strArguments
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p.StartInfo.RedirectStandardOutput = True
            p.StartInfo.RedirectStandardError = True
            p.StartInfo.RedirectStandardInput = True
            p.StartInfo.UseShellExecute = False
            p.StartInfo.FileName = CurrentDir & "\z7za.exe"
            p.StartInfo.WorkingDirectory = mPathDocsPdv & "tmpBD"
            p.StartInfo.Verb = "runas"
            p.StartInfo.CreateNoWindow = True

            p.Start()

            Dim sIn As StreamWriter = p.StandardInput
            Dim sOut As StreamReader = p.StandardOutput
            Dim sErr As StreamReader = p.StandardError
            ' Standard error is read in the background while standard output is read line by line,
            ' so neither pipe can fill up and stall the process.
            Dim errTask As System.Threading.Tasks.Task(Of String) = sErr.ReadToEndAsync()
            While Not sOut.EndOfStream
                Dim s As String = sOut.ReadLine()
                mStr7zMsg += s & vbCrLf
            End While
            mStr7zMsgError = errTask.Result

            sIn.Close()
            p.WaitForExit()
            mExitCode = p.ExitCode
            p.Close()
            Dim strArchivo As String = New DirectoryInfo(strDest).Name

            ' In debug mode the output is saved under zLogs, named after the last folder of the
            ' destination.
            If mBolDebug Then WriteLogFile(mPathDocsPdv & "zLogs\Unzip_" & strArchivo & ".log", mStr7zMsg)

            _7zUn7zLocal = True
        Catch ex As Exception
            WriteErrorLog("_7zUn7zLocal - " & ex.Message, False)
            _7zUn7zLocal = False
        End Try
    End Function

    ''' <summary>
    ''' Creates the Rfc folder tree, unpacks the bundled Rfc.zip into a temporary folder and copies
    ''' each file to the same relative path under mPathDocsPdv. Files that already exist are never
    ''' overwritten. A failure removing the temporary folder is not caught, so it reaches the
    ''' caller.
    ''' </summary>
    Public Sub CheckRFCBaseFiles(bolCer As Boolean)

        Directory.CreateDirectory(mPathDocsPdv & "Rfc\Base")
        Directory.CreateDirectory(mPathDocsPdv & "Rfc\Base\xslt")
        Directory.CreateDirectory(mPathDocsPdv & "Rfc\Cer")
        Directory.CreateDirectory(mPathDocsPdv & "Rfc\Docs")
        Directory.CreateDirectory(mPathDocsPdv & "Rfc\TEMP")
        Directory.CreateDirectory(mPathDocsPdv & "Rfc\Rpt")

        Dim strCompressedFile As String

        If mBolOwin Then
            strCompressedFile = CurrentDir & "\Rfc.zip"
        Else
            strCompressedFile = HttpContext.Current.Request.PhysicalApplicationPath.ToString() & "bin\Rfc.zip"
        End If

        Dim _mPathTmpA As String = mPathDocsPdv & "Rfc\TEMP\" & System.Guid.NewGuid.ToString()
        Directory.CreateDirectory(_mPathTmpA)
        If Extract7zLocal(strCompressedFile, _mPathTmpA) Then

            Dim sourceFiles As List(Of String) = System.IO.Directory.GetFiles(_mPathTmpA, "*.*", System.IO.SearchOption.AllDirectories).ToList()

            For Each strFile In sourceFiles
                ' Removes the temporary folder and its separator. For example,
                ' <tmp>\Rfc\Base\x.xslt becomes Rfc\Base\x.xslt. The target folder must already
                ' exist, which the CreateDirectory calls above ensure for the Rfc tree.
                Dim strNewFileName As String = strFile.Substring(_mPathTmpA.Length + 1)
                Try
                    If Not File.Exists(mPathDocsPdv & strNewFileName) Then File.Copy(strFile, mPathDocsPdv & strNewFileName, False)
                Catch ex As Exception
                    WriteErrorLog("CheckBaseFiles Files - " & ex.Message, False)
                End Try
            Next

        End If
        Directory.Delete(_mPathTmpA, True)

        ' Copies the signing files to the mFeRut* paths only where a file is missing there. The
        ' .pfx paths are taken from the .cer paths, lowercased: "C:\Cer\A.CER" becomes
        ' "c:\cer\a.pfx".
        If bolCer Then

            '''''Cer'''''

            ''''''''''''''''''Pfx''''''''
            Dim strCerPfx As String
            Dim strCerPfx2 As String

            Try
                strCerPfx = Replace(mStrCertiPath.ToString.ToLower, ".cer", ".pfx")
            Catch ex As Exception
                WriteErrorLog("CheckBaseFiles Cer - " & ex.Message, False)
                strCerPfx = String.Empty
            End Try

            Try
                strCerPfx2 = Replace(mFeRutCer.ToString.ToLower, ".cer", ".pfx")
            Catch ex As Exception
                WriteErrorLog("CheckBaseFiles Cer 2 - " & ex.Message, False)
                strCerPfx2 = String.Empty
            End Try

            If Not File.Exists(strCerPfx2) Then

                Try
                    File.Copy(strCerPfx, strCerPfx2)
                Catch ex As Exception
                    WriteErrorLog("CheckBaseFiles Pfx - " & ex.Message, False)
                End Try

            End If

            ''''''''''''''''''Sel''''''''
            If Not File.Exists(mFeRutSel) Then

                Try
                    File.Copy(mStrSelloPath, mFeRutSel)
                Catch ex As Exception
                    WriteErrorLog("CheckBaseFiles Sel - " & ex.Message, False)
                End Try

            End If


            If Not File.Exists(mFeRutCer) Then

                Try
                    File.Copy(mStrCertiPath, mFeRutCer)
                Catch ex As Exception
                    WriteErrorLog("CheckBaseFiles Cer - " & ex.Message, False)
                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes the flag to the parameter row suc = 0. The in-memory mBolAllReports only changes when
    ''' ReadParamsDB runs again. Returns True even if no row matched.
    ''' </summary>
    Public Function SetBolAllReports(st As Integer) As Boolean
        Try
            Using sQLiteConnection As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Using sqlCMD As New SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET bolAllReports = @bolAllReports WHERE suc = @Cve;", sQLiteConnection)

                    sqlCMD.CommandType = CommandType.Text
                    sqlCMD.Parameters.Add("@Cve", DbType.Int32)
                    sqlCMD.Parameters("@Cve").Value = 0
                    sqlCMD.Parameters.Add("@bolAllReports", DbType.Int32)
                    sqlCMD.Parameters("@bolAllReports").Value = st
                    sQLiteConnection.Open()
                    sqlCMD.ExecuteNonQuery()
                    sQLiteConnection.Close()
                End Using
            End Using
            Return True
        Catch ex As Exception
            WriteErrorLog("SetBolAllReports - " & ex.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one row with per-type defaults: "" for String, the current time for DateTime, 0 for
    ''' Decimal and Int32. Columns of any other type stay DBNull. Returns the same table; on failure
    ''' it returns a new empty table instead.
    ''' </summary>
    Public Function NewDataTableBlankRow(ByVal dt As DataTable)
        Try
            Dim dr As DataRow = dt.NewRow()

            Dim cols As Integer = dt.Columns.Count - 1

            For i As Integer = 0 To cols

                If dt.Columns(i).DataType.ToString().Equals("System.String") = True Then
                    dr(i) = String.Empty
                ElseIf dt.Columns(i).DataType.ToString().Equals("System.DateTime") = True Then
                    dr(i) = DateTime.Now
                ElseIf dt.Columns(i).DataType.ToString().Equals("System.Decimal") = True Then
                    dr(i) = 0
                ElseIf dt.Columns(i).DataType.ToString().Equals("System.Int32") = True Then
                    dr(i) = 0
                End If

            Next

            ' Inserting at Rows.Count puts the row at the end.
            dt.Rows.InsertAt(dr, dt.Rows.Count())
            Return dt

        Catch ex As Exception
            Return New DataTable
        End Try
    End Function

    ''' <summary>
    ''' The cancel-reason table: codes "01" to "09", numbered in the order of the list below.
    ''' </summary>
    Public Function MakeMca() As DataTable

        Dim mca As New DataTable
        ' The columns as report 17's MotCan subreport reads them.
        mca.Columns.Add("aCve")
        mca.Columns.Add("aDes")

        Dim lst As List(Of String) = New List(Of String)
        lst.Add("Comida fría")
        lst.Add("Mal Servicio")
        lst.Add("Quemado")
        lst.Add("Crudo")
        lst.Add("Tiempo de espera")
        lst.Add("Error del mesero")
        lst.Add("Cuenta equivocada")
        lst.Add("Cambio de Mesa")
        lst.Add("No Gusto")

        Try

            Dim k As Integer = 1
            For Each itm As String In lst
                mca.Rows.Add(k.ToString.PadLeft(2, "0"), itm)
                k += 1
            Next

        Catch ex As Exception

            WriteErrorLog("Create languagePrompts - " & ex.Message, False)

        End Try

        Return mca

    End Function

    ''' <summary>
    ''' Only text whose trimmed form starts and ends with matching {} or [] and parses with
    ''' JToken.Parse counts as valid. "[1,2]" is True; "42" is False even though it is valid JSON.
    ''' Every False case is logged with the text.
    ''' </summary>
    Public Function IsValidJson(strInput As String) As Boolean
        If String.IsNullOrWhiteSpace(strInput) Then
            Return False
        End If
        strInput = strInput.Trim()
        If (strInput.StartsWith("{") AndAlso strInput.EndsWith("}")) OrElse (strInput.StartsWith("[") AndAlso strInput.EndsWith("]")) Then
            Try
                Newtonsoft.Json.Linq.JToken.Parse(strInput)
                Return True
            Catch jex As Newtonsoft.Json.JsonReaderException
                WriteErrorLog("JSON: " & strInput & " is no Valid JSON String, - " & jex.Message, False)
                Return False
            Catch ex As Exception
                WriteErrorLog("JSON: " & strInput & " is no Valid JSON String, - " & ex.ToString, False)
                Return False
            End Try
        Else
            WriteErrorLog("JSON: " & strInput & " is no Valid JSON String", False)
            Return False
        End If
    End Function

    Public Async Function ReadConfigFileAsync() As Task

        If File.Exists(mPathCfgFile) Then
            Using cfgFileReader As New IO.StreamReader(mPathCfgFile)

                Dim cfgJsonString As String = Await cfgFileReader.ReadToEndAsync()

            End Using
        End If

    End Function

    ''' <summary>
    ''' Levels 0 to 4 map to Debug through Fatal on the back-end logger (EnumIErrores values are
    ''' taken as their level); ex1 is attached at every level.
    ''' </summary>
    Public Sub WriteBackendLog(ByVal strMsg As String, ByVal intLevel As Integer, Optional ex1 As Exception = Nothing)
        Try
            ' Falls back to the main logger when the back-end logger is Nothing. Levels outside 0
            ' to 4 write nothing, and logging failures are ignored.
            Dim log As ILog = If(BackendPdvLoggerDebugDll, logger)
            Select Case intLevel
                Case 0
                    log.Debug(strMsg, ex1)
                Case 1
                    log.Info(strMsg, ex1)
                Case 2
                    log.Warn(strMsg, ex1)
                Case 3
                    log.[Error](strMsg, ex1)
                Case 4
                    log.Fatal(strMsg, ex1)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Trims the string columns as Trim_Datatable does and removes the given prefix from the
    ''' column names: with "PdvCta_", PdvCta_Fec becomes Fec.
    ''' </summary>
    Public Function Trim_Datatable_RenameColumn(dt As DataTable, strPrefix As String) As DataTable
        dt = Trim_Datatable(dt)
        For Each dc As DataColumn In dt.Columns
            ' The length check keeps a column named exactly the prefix. Renaming to a name the
            ' table already has throws DuplicateNameException.
            If dc.ColumnName.StartsWith(strPrefix, StringComparison.OrdinalIgnoreCase) AndAlso dc.ColumnName.Length > strPrefix.Length Then
                dc.ColumnName = dc.ColumnName.Substring(strPrefix.Length)
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' One column per public property of T, one row per item; Nothing values become DBNull.
    ''' </summary>
    Public Function ListOfToDatatable(Of T)(list As IList(Of T)) As DataTable
        ' Columns follow TypeDescriptor's property order. Nullable(Of X) properties become columns
        ' of type X, because DataTable columns cannot hold Nullable types.
        Dim props As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(GetType(T))
        Dim table As New DataTable()
        For i As Integer = 0 To props.Count - 1
            Dim prop As System.ComponentModel.PropertyDescriptor = props(i)
            table.Columns.Add(prop.Name, If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType))
        Next
        Dim values As Object() = New Object(props.Count - 1) {}
        ' A Nothing list gives a table with the columns but no rows.
        If list IsNot Nothing Then
            For Each item As T In list
                For i As Integer = 0 To values.Length - 1
                    ' The values array is reused for each item; Rows.Add copies it into the new
                    ' row.
                    values(i) = If(props(i).GetValue(item), DBNull.Value)
                Next
                table.Rows.Add(values)
            Next
        End If
        Return table
    End Function

    ''' <summary>
    ''' True when the SQL Server at server lists a database with that name. An empty name, or any
    ''' connection or query error, counts as not found.
    ''' </summary>
    Public Function CheckDatabaseExists(ByVal server As String, ByVal database As String) As Boolean
        If String.IsNullOrEmpty(server) Or String.IsNullOrEmpty(database) Then
            Return False
        End If
        Try
            ' Connects to master with uid and pwd, not the login of the BD* connection strings.
            ' The name is passed as a parameter.
            Dim cnnString = "Data Source=" & server & ";uid=" & uid & ";pwd=" & pwd & ";Initial Catalog=master;Connection Timeout=" & mIntSQLTimeOut
            Using connection As New SqlConnection(cnnString)
                connection.Open()
                Using cmd As New SqlCommand("select * from master.dbo.sysdatabases where name=@name", connection)
                    cmd.Parameters.Add("@name", SqlDbType.NVarChar).Value = database
                    Using reader = cmd.ExecuteReader()
                        Return reader.HasRows
                    End Using
                End Using
            End Using
        Catch ex As Exception
            WriteErrorLog("Error CheckDatabaseExists, server: " & server & ", database: " & database, False, ex)
            Return False
        End Try
    End Function

End Module
