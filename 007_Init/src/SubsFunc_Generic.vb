Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Web
Imports log4net
Imports Newtonsoft.Json

Module SubsFunc_Generic


    ''' <summary>
    ''' Startup sequence, in order: logging, host detection, creating or upgrading the SQLite store,
    ''' reading its parameter row, reading the JSON config, then building connection strings from
    ''' both. Returns True only when the parameter row was read. Any exception returns False with
    ''' mDllMsg set. With Sp set, the SQLite creation step is skipped and an existing store is
    ''' assumed.
    ''' </summary>
    Public Function ReadCFGJSONFile(Optional Sp As Boolean = False, Optional sFileName As String = "") As Boolean
        Directory.CreateDirectory(mPathDocsPdv & "Logs")
        ' Set before Configure below, so that appenders set up to use these properties see the
        ' values.
        log4net.GlobalContext.Properties("LogFileName") = mPathDocsPdv & "Logs\WebApi_Pdv.log"
        log4net.GlobalContext.Properties("LogFileNameError") = mPathDocsPdv & "Logs\WebApi_Pdv_Error.log"
        log4net.GlobalContext.Properties("LogFileNameDebug") = mPathDocsPdv & "Logs\WebApi_Pdv_Debug.log"
        log4net.GlobalContext.Properties("LogFileNameRappi") = mPathDocsPdv & "Logs\WebApi_Pdv_Rappi.log"
        If Not String.IsNullOrEmpty(sFileName) Then
            ' Set only when a name is given. Otherwise ErrorLogToSend keeps whatever value it
            ' already had.
            log4net.GlobalContext.Properties("ErrorLogToSend") = mPathDocsPdv & "Logs\" & sFileName & "\ErrorToSend.log"
        End If

        log4net.Config.XmlConfigurator.Configure()
        logger = LogManager.GetLogger("LordaTec_Pdv_Appender")
        RappiLoggerDll = LogManager.GetLogger("LordaTec_Rappi")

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
                ' GetEntryAssembly is Nothing when there is no managed entry point, as when hosted
                ' by ASP.NET in IIS, and set in a self-hosted process. mBolOwin then chooses
                ' between CurrentDir and HttpContext paths here, in CheckRPTFiles and in
                ' CheckRFCBaseFiles.
                Dim j As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
                If IsNothing(j) Then
                    mBolOwin = False
                    ' Exit Try leaves the block with mBolOwin already False.
                    Exit Try
                End If

                j.GetName()

                mBolOwin = True

            Catch ex As Exception
                mBolOwin = False
            End Try

            ' When this returns False, the function ends with its default result of False.
            If CreateSQLiteDatabase(Sp) Then

                If ReadParamsDB() Then
                    Directory.CreateDirectory(mPathDocsPdv & "Cfg")
                    If File.Exists(mPathCfgFile) Then
                        Dim aFileName As String = mPathCfgFile
                        Dim jsonString As String = File.ReadAllText(aFileName)
                        Dim res As CfgJSONData = JsonConvert.DeserializeObject(Of CfgJSONData)(jsonString, JSONDecimalSettings)

                        ' These run after ReadParamsDB, so the server and license from the JSON
                        ' file take precedence over sqlServer and license from the parameter row.
                        mStrPdvSvrSQL = res.pdvsqlserver
                        mStrPdvLic = res.licencia

                        mStrApiServer = AesEncryption.Decrypt(res.APISvrUrl)
                        mStrApiUser = AesEncryption.Decrypt(res.APIUsername)
                        mStrApiPasswd = AesEncryption.Decrypt(res.APIPassword)

                        ' In VB a String compared with Nothing is also equal when it is empty, so
                        ' an empty decrypted value falls back to the default too.
                        If mStrApiServer = Nothing Then mStrApiServer = "https://reports-api.example:11200/api"
                        If mStrApiUser = Nothing Then mStrApiUser = "upload"
                        If mStrApiPasswd = Nothing Then mStrApiPasswd = mStrReportsPasswordRead

                    Else
                        ' The defaults are only written to disk. This call keeps the server and
                        ' license from ReadParamsDB and whatever API values are already in memory.
                        ' The new file is read on the next call.
                        mDllMsg = "No existe archivo " & mPathCfgFile & ", creando con valores por defecto."
                        bolReadURLTxt = False
                        ' The API fields are stored encrypted, matching the Decrypt calls in the
                        ' branch above.
                        Dim strJsonText As String = JsonConvert.SerializeObject(New CfgJSONData() With {.pdvsqlserver = Dns.GetHostName.ToString & "\SQLExpress,1433", .licencia = "000999", .APISvrUrl = AesEncryption.Encrypt("https://reports-api.example:11200/api"), .APIUsername = AesEncryption.Encrypt("upload"), .APIPassword = AesEncryption.Encrypt(mStrReportsPasswordRead)}, Formatting.Indented).ToString()
                        Try
                            Using _WriteText As StreamWriter = New StreamWriter(mPathCfgFile, False, System.Text.Encoding.UTF8)
                                _WriteText.Write(strJsonText)
                            End Using
                        Catch ex As Exception
                            WriteErrorLog("Create blank " & mPathCfgFile & " - " & ex.Message, False)
                        End Try
                    End If

                    ' On 01-01 the previous year is used, so on the first day of year Y the yearly
                    ' database names end in Y-1.
                    mStrYear = DateTime.Now.Year.ToString
                    If DateTime.Now.ToString("dd-MM") = "01-01" Then mStrYear = (CInt(mStrYear) - 1).ToString

                    ' Example: license 000999 in year Y gives BDRfc_000999_Y.
                    mStrBDRfc = "BDRfc_" & mStrRfcLic & "_" & mStrYear
                    ' These strings are built after ReadParamsDB because the server names,
                    ' licenses and mIntSQLTimeOut come from the parameter row. In SqlClient a
                    ' Connection Timeout of 0 means waiting without limit.
                    mStrBDRfcConn = "Server=" & mStrRfcSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=" & mStrBDRfc & ";Connection Timeout=" & mIntSQLTimeOut

                    mStrBDWebConn = "Server=" & mStrPdvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDWeb;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDPdvConn = "Server=" & mStrPdvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDPdv;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDSvcConn = "Server=" & mStrSvcSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDSvc;Connection Timeout=" & mIntSQLTimeOut

                    mStrSucVtConn = "Server=" & mStrPdvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDPdv;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDDatConn = "Server=" & mStrSvcSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDDat;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDDelConn = "Server=" & mStrDelSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=BDDel;Connection Timeout=" & mIntSQLTimeOut

                    mStrBDAnv = "BDAnv_" & mStrAnvLic & "_" & mStrYear

                    mStrBDAnvConn = "Server=" & mStrAnvSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=" & mStrBDAnv & ";Connection Timeout=" & mIntSQLTimeOut

                    Try

                        If mBolOwin Then

                            mPathMVCFiles = CurrentDir & "\"
                        Else

                            ' HttpContext.Current is Nothing outside a request thread. The
                            ' exception then lands in the Catch below, which falls back to
                            ' CurrentDir.
                            mPathMVCFiles = HttpContext.Current.Server.MapPath(".")
                            mPathMVCFiles = HttpContext.Current.Request.PhysicalApplicationPath.ToString()


                        End If

                    Catch ex As Exception
                        mPathMVCFiles = CurrentDir & "\"
                        WriteErrorLog("MVCFiles 2 - " & ex.Message, False)
                    End Try

                    ' bolReadURLTxt ends True here even when the config file was just created with
                    ' defaults.
                    ReadCFGJSONFile = True
                    bolReadURLTxt = True

                Else
                    mDllMsg = "Error en lectura de " & mPathCfgFile
                    ReadCFGJSONFile = False
                    bolReadURLTxt = False
                End If

            End If

        Catch ex As Exception
            mDllMsg = "Error en lectura de " & mPathCfgFile
            ReadCFGJSONFile = False
            bolReadURLTxt = False
        End Try

    End Function

    ''' <summary>
    ''' Creates the SQLite store on first run, then brings its schema up to date on every run.
    ''' Returns True after the upgrade block, even if a step in it failed, and False when first-time
    ''' creation fails. The directory calls sit outside the Try, so their exceptions reach the
    ''' caller.
    ''' </summary>
    Public Function CreateSQLiteDatabase(Optional Sp As Boolean = False) As Boolean

        If Sp Then Return True

        Dim sQLiteConnection As New SQLiteConnection()
        Dim sqlCMD As New SQLiteCommand()
        Dim str_sql As String = "///new str_sql string\\\"

        Directory.CreateDirectory(mPathDocsPdv & "Data")
        Directory.CreateDirectory(mPathDocsPdv & "Cfg")

        Try

            ' Host name plus the SQL Express instance. In SqlClient the port after the comma is
            ' used directly, without instance lookup.
            Dim sqlServer As String = Dns.GetHostName().ToString & "\SQLExpress,1433"

            If Not File.Exists(mStrSQLiteDataDBFile) Then
                SQLiteConnection.CreateFile(mStrSQLiteDataDBFile)
                Try

                    Try

                        sQLiteConnection = New SQLiteConnection() With {.ConnectionString = mStrSQLiteDataDBConnString}
                        sQLiteConnection.Open()

                        sqlCMD.Connection = sQLiteConnection

                        ' The seed row has suc = 0, and ReadParamsDB and SetBolAllReports touch
                        ' only that row. DATETIME('now') gives UTC text; in an INTEGER-affinity
                        ' column, text that is not numeric is stored as text.
                        str_sql = "
                    CREATE TABLE IF NOT EXISTS [WebAPI_Pdv_Prm] (
                    [suc] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [sqlServer] VARCHAR(512) NOT NULL,
                    [license] VARCHAR(6) NOT NULL,
                    [abr] VARCHAR(4) NOT NULL,
                    [caj] VARCHAR(4) NOT NULL,
                    [pos] VARCHAR(3) NOT NULL,
                    [nomCta] VARCHAR(2024) DEFAULT (null),
                    [folPaypal] INTEGER DEFAULT 0,
                    [tipoVta] VARCHAR(2) NOT NULL
                    );

                    INSERT INTO WebAPI_Pdv_Prm(suc, sqlServer, license, abr, caj, pos, nomCta, tipoVta) VALUES (0, @sqlServer, '000999', '1072', '1071', '05', 'Web', '3');

                    CREATE TABLE IF NOT EXISTS [ordersRequest] (
                    [request_id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] INTEGER DEFAULT (DATETIME('now')),
                    [webOrder] VARCHAR(256) NOT NULL,
                    [webDate] INTEGER,
                    [pdvCta] VARCHAR(256),
                    [pdvFec] INTEGER,
                    [status] VARCHAR(10) NOT NULL,
                    [msg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [folioPaypal] TEXT,
                    [userid] INTEGER,
                    [username] VARCHAR(256)
                    );

                    CREATE UNIQUE INDEX [request_id] ON [ordersRequest] ([request_id] ASC);

                    CREATE TABLE IF NOT EXISTS [ordersRequest_cardex] (
                    [request_id] INTEGER NOT NULL,
                    [request_text] TEXT
                    );"

                        sqlCMD.CommandText = str_sql
                        ' One parameter is bound for the whole multi-statement text; only the
                        ' INSERT uses it.
                        sqlCMD.Parameters.AddWithValue("@sqlServer", sqlServer)
                        sqlCMD.ExecuteNonQuery()
                        sqlCMD.Parameters.Clear()

                        sQLiteConnection.Close()

                    Catch ex As Exception
                        WriteErrorLog("CreateSQLiteDatabase CreateDB, str_sql: " & str_sql & " - " & ex.Message, False)
                        Try
                            ' The half-made file is deleted because creation runs only when the
                            ' file is absent. A leftover file would skip the seed row on every
                            ' later start.
                            File.Delete(mStrSQLiteDataDBFile)
                        Catch exx As Exception
                        End Try
                        CreateSQLiteDatabase = False
                        Exit Function
                    End Try
                Finally
                    sQLiteConnection.Close()
                End Try

            End If

            Try

                sQLiteConnection = New SQLiteConnection() With {.ConnectionString = mStrSQLiteDataDBConnString}
                sQLiteConnection.Open()


                sqlCMD.Connection = sQLiteConnection

                ' The schema is read once, before any change below. Every check in this block sees
                ' the layout as it was when the method started, and a table created further down
                ' in the same call still counts as absent for later checks that name it. A table
                ' counts as present only when it has column rows in this schema.
                Dim st As DataTable = sQLiteConnection.GetSchema("Columns")


                ' Each block adds its column only when the snapshot lacks it, so this whole block
                ' can run on every start. The order of the blocks also fixes the column order that
                ' ReadParamsDB reads by position.
                If st.Select("COLUMN_NAME = 'folPaypal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [folPaypal] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'tipoVta' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' SQLite accepts ADD COLUMN with NOT NULL only when a non-null default is
                    ' given. Existing rows take '3'.
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [tipoVta] VARCHAR(2) NOT NULL DEFAULT '3';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If


                If st.Select("COLUMN_NAME = 'GiftCardGroup' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardGroup] VARCHAR(3) DEFAULT '000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardStore' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardStore] VARCHAR(3) DEFAULT '000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardName' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' SQLite does not enforce VARCHAR lengths, so the 11-character default is
                    ' stored whole in this VARCHAR(3) column.
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardName] VARCHAR(3) DEFAULT 'Certificado';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'RewardGroup' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardGroup] VARCHAR(3) DEFAULT '000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'RewardCategory' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardCategory] VARCHAR(1) DEFAULT '1';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'RewardStore' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardStore] VARCHAR(3) DEFAULT '000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'RewardCashier' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardCashier] VARCHAR(4) DEFAULT '0000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'RewardFolio' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardFolio] VARCHAR(8) DEFAULT '00000000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'RewardNote' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardNote] VARCHAR(6) DEFAULT '000000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'userid' AND TABLE_NAME = 'ordersRequest'").Length = 0 Then
                    str_sql = "ALTER TABLE ordersRequest ADD COLUMN [userid] INTEGER;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'username' AND TABLE_NAME = 'ordersRequest'").Length = 0 Then
                    str_sql = "ALTER TABLE ordersRequest ADD COLUMN [username] VARCHAR(256);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("TABLE_NAME = 'cardex'").Length = 0 Then
                    str_sql = "CREATE TABLE IF NOT EXISTS [cardex] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now')),
                    [requestUri] TEXT,
                    [method] VARCHAR(20),
                    [status] INTEGER,
                    [statusMsg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [userid] INTEGER,
                    [username] VARCHAR(50),
                    [body] VARCHAR
                    );"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If


                ' This runs when cardex has no method column. Method is added first because the
                ' copy below selects it by name. The table is then rebuilt through cardexbk with
                ' nine columns. The rebuilt table has no body column, and body values are not
                ' copied.
                If st.Select("COLUMN_NAME = 'method' AND TABLE_NAME = 'cardex'").Length = 0 Then
                    str_sql = "ALTER TABLE cardex ADD COLUMN [method] VARCHAR(20);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()

                    str_sql = "CREATE TABLE IF NOT EXISTS [cardexbk] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now')),
                    [requestUri] TEXT,
                    [method] VARCHAR(20),
                    [status] INTEGER,
                    [statusMsg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [userid] INTEGER,
                    [username] VARCHAR(50)
                    );"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()

                    str_sql = "INSERT INTO cardexbk
                            SELECT id,date,requestUri,method,status,statusMsg,ipaddr,userid,username
                            FROM cardex;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()

                    ' Drop and rename run only after the copy has finished. cardexbk then takes
                    ' the name cardex, so all other code keeps using that name.
                    str_sql = "DROP table cardex;
                               ALTER TABLE cardexbk RENAME TO cardex;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()

                End If

                If st.Select("COLUMN_NAME = 'sucursal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' NOT NULL needs the default here for the same reason as tipoVta. Existing
                    ' rows get '000'.
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [sucursal] VARCHAR(3) NOT NULL DEFAULT '000';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("TABLE_NAME = 'sucursalesTickets'").Length = 0 Then
                    str_sql = "CREATE TABLE IF NOT EXISTS [sucursalesTickets] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [sucursal] VARCHAR(3) NOT NULL,
                    [descripcion] TEXT,
                    [url] TEXT,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now'))
                    );"

                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("TABLE_NAME = 'sucursales'").Length = 0 Then
                    str_sql = "CREATE TABLE IF NOT EXISTS [sucursales] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [sucursal] VARCHAR(3) NOT NULL,
                    [descripcion] TEXT,
                    [url] TEXT,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now'))
                    );"

                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'vipServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [vipServer] VARCHAR(512);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'vipLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [vipLic] VARCHAR(6);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'cerServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [cerServer] VARCHAR(512);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'cerLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [cerLic] VARCHAR(6);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'rfcServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rfcServer] VARCHAR(512);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'rfcLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rfcLic] VARCHAR(6);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'instanciasPdv' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [instanciasPdv] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'body' AND TABLE_NAME = 'cardex'").Length = 0 Then
                    str_sql = "ALTER TABLE cardex ADD COLUMN [body] VARCHAR;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardPOST' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPOST] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardCashier' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardCashier] VARCHAR(4);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardPayPlu' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPayPlu] VARCHAR(5);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardPos' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPos] VARCHAR(2);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardPrefix' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPrefix] VARCHAR(8);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardFolioPaypal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardFolioPaypal] INTEGER DEFAULT 1;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GiftCardCertPlu' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardCertPlu] VARCHAR (5);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("TABLE_NAME = 'c_UsoCFDI'").Length = 0 Then
                    ' When this runs, the catalogue is dropped and rebuilt whole. The D codes
                    ' carry moral = 0 and all others 1. The sequence ends at 22, so the next
                    ' inserted row gets id 23.
                    str_sql = "
PRAGMA foreign_keys = false;

DROP TABLE IF EXISTS ""c_UsoCFDI"";
CREATE TABLE ""c_UsoCFDI"" (
  ""id"" INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
  ""c_UsoCFDI"" VARCHAR(3) NOT NULL,
  ""descripcion"" VARCHAR(256),
  ""fisica"" integer DEFAULT TRUE,
  ""moral"" integer DEFAULT TRUE
);

INSERT INTO ""c_UsoCFDI"" VALUES (1, 'G01', 'Adquisición de mercancias', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (2, 'G02', 'Devoluciones, descuentos o bonificaciones', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (3, 'G03', 'Gastos en general', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (4, 'I01', 'Construcciones', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (5, 'I02', 'Mobilario y equipo de oficina por inversiones', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (6, 'I03', 'Equipo de transporte', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (7, 'I04', 'Equipo de computo y accesorios', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (8, 'I05', 'Dados, troqueles, moldes, matrices y herramental', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (9, 'I06', 'Comunicaciones telefónicas', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (10, 'I07', 'Comunicaciones satelitales', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (11, 'I08', 'Otra maquinaria y equipo', 1, 1);
INSERT INTO ""c_UsoCFDI"" VALUES (12, 'D01', 'Honorarios médicos, dentales y gastos hospitalarios.', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (13, 'D02', 'Gastos médicos por incapacidad o discapacidad', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (14, 'D03', 'Gastos funerales.', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (15, 'D04', 'Donativos.', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (16, 'D05', 'Intereses reales efectivamente pagados por créditos hipotecarios (casa habitación).', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (17, 'D06', 'Aportaciones voluntarias al SAR.', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (18, 'D07', 'Primas por seguros de gastos médicos.', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (19, 'D08', 'Gastos de transportación escolar obligatoria.', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (20, 'D09', 'Depósitos en cuentas para el ahorro, primas que tengan como base planes de pensiones.', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (21, 'D10', 'Pagos por servicios educativos (colegiaturas)', 1, 0);
INSERT INTO ""c_UsoCFDI"" VALUES (22, 'P01', 'Por definir', 1, 1);

UPDATE ""sqlite_sequence"" SET seq = 22 WHERE name = 'c_UsoCFDI';

PRAGMA foreign_keys = true;
"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'ReportsUseName' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsUseName] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'ReportsName' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsName] VARCHAR (512);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'svcServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [svcServer] VARCHAR(512);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'NombreFiscal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [NombreFiscal] VARCHAR(256);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'ImpresorReportes' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ImpresorReportes] VARCHAR(256);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("TABLE_NAME = 'cardexReports'").Length = 0 Then
                    str_sql = "CREATE TABLE IF NOT EXISTS [cardexReports] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now')),
                    [report] VARCHAR(10),
                    [branch] VARCHAR(10),
                    [userID] VARCHAR(512),
                    [deviceID] VARCHAR(512),
                    [requestUri] TEXT,
                    [method] VARCHAR(20),
                    [status] INTEGER,
                    [statusMsg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [usernameid] INTEGER,
                    [username] VARCHAR(50)
                    );"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'PDFReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [PDFReports] INTEGER DEFAULT 1;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'sistema' AND TABLE_NAME = 'sucursales'").Length = 0 Then
                    str_sql = "ALTER TABLE sucursales ADD COLUMN [sistema] INTEGER DEFAULT 1;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'ReportsSucBDPdv' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsSucBDPdv] INTEGER DEFAULT 1;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'SQLTimeOut' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [SQLTimeOut] INTEGER DEFAULT 10;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'anvServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [anvServer] VARCHAR(512);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'anvLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [anvLic] VARCHAR(6);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'ReportsVector' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' The default is 256 '1' characters, matching the VARCHAR(256) size.
                    Dim s1 As String = StrDup(256, "1")
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsVector] VARCHAR(256) DEFAULT '" & s1 & "';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'numLorvoLor' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [numLorvoLor] VARCHAR(6);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'GeneratedReportsVector' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim s1 As String = StrDup(256, "1")
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GeneratedReportsVector] VARCHAR(256) DEFAULT '" & s1 & "';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'bolAllReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim s1 As String = StrDup(256, "1")
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolAllReports] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'bolUploadReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim s1 As String = StrDup(256, "1")
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolUploadReports] INTEGER DEFAULT 1;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'bolCloudReportServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim s1 As String = StrDup(256, "1")
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolCloudReportServer] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'bolUploadReportsPdf' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim s1 As String = StrDup(256, "1")
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolUploadReportsPdf] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'bolArgus' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim s1 As String = StrDup(256, "1")
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolArgus] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'argusVecSub' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [argusVecSub] VARCHAR(10) DEFAULT '11100044';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'argusVtaTip' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [argusVtaTip] VARCHAR(256) DEFAULT 'Comedor,11101|Para Llevar,11102|A Domicilio,11103|En Auto,11104|Otros,';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If
                If st.Select("COLUMN_NAME = 'argusRep05Otros' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [argusRep05Otros] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If
                If st.Select("COLUMN_NAME = 'pdfGen' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [pdfGen] INTEGER DEFAULT 1;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                ''''''''''''Domicilios


                If st.Select("COLUMN_NAME = 'delServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [delServer] VARCHAR(512);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("TABLE_NAME = 'rappiTerminals'").Length = 0 Then

                    ' The trigger fires when an update leaves lastUpdate unchanged or earlier, and
                    ' restamps it with CURRENT_TIMESTAMP (UTC, whole seconds). Callers can
                    ' therefore change status or ipaddr without setting lastUpdate themselves.
                    ' With SQLite's recursive triggers off by default, the inner update does not
                    ' fire it again.
                    str_sql = "
                    PRAGMA foreign_keys = false;

                    CREATE TABLE IF NOT EXISTS [rappiTerminals] (
                    [terminal] VARCHAR(3) NOT NULL,
                    [ipaddr] VARCHAR(20),
                    [storeid] VARCHAR(20),
                    [status] INTEGER DEFAULT 0,
                    [lastUpdate] DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
                    PRIMARY KEY ([terminal])
                    );
                    CREATE TRIGGER [UpdatelastUpdate]
                    AFTER UPDATE
                    ON [rappiTerminals]
                    FOR EACH ROW
                    WHEN NEW.lastUpdate <= OLD.lastUpdate
                    BEGIN
                        update rappiTerminals set lastUpdate=CURRENT_TIMESTAMP where terminal=OLD.terminal;
                    END;

                    PRAGMA foreign_keys = true;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()

                End If

                If st.Select("COLUMN_NAME = 'rappiStoreId' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiStoreId] VARCHAR(20);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'rappiPagoPlu' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiPagoPlu] VARCHAR(5);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'rappiPago' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiPago] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'abrRappi' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [abrRappi] VARCHAR(4);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'cajRappi' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [cajRappi] VARCHAR(4);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'posRappi' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [posRappi] VARCHAR(3);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'nomCtaRappi' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [nomCtaRappi] VARCHAR(2024) DEFAULT (null);"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'tipoVtaRappi' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [tipoVtaRappi] VARCHAR(2) DEFAULT '4';"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                If st.Select("COLUMN_NAME = 'useOtpPass' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [useOtpPass] INTEGER DEFAULT 0;"
                    sqlCMD.CommandText = str_sql
                    sqlCMD.ExecuteNonQuery()
                End If

                sQLiteConnection.Close()

            Catch ex As Exception
                WriteErrorLog("CreateSQLiteDatabase Tables, str_sql: " & str_sql & " - " & ex.Message, False)
            End Try

            ' Reached even when a step in the block above threw. That failure is only logged, and
            ' the columns after the failing step stay missing until a later run adds them.
            CreateSQLiteDatabase = True

        Catch ex As Exception
            WriteErrorLog("CreateSQLiteDatabase " & str_sql & " - " & ex.Message, False)
            CreateSQLiteDatabase = False
        End Try


    End Function


    ''' <summary>
    ''' Creates BDDat on the mStrSvcSvrSQL server when it is missing, then adds missing tables and
    ''' columns. The second part uses mStrBDDatConn, so ReadCFGJSONFile must have built it first.
    ''' Returns False at the first failing part.
    ''' </summary>
    Public Function Create_MSSQL_Db() As Boolean

        Dim str_sql As String = String.Empty

        Try

            ' The folder is created first because CREATE DATABASE places the data and log files in
            ' it. Thanks to IF NOT EXISTS, an existing database keeps its files and settings. The
            ' data file grows in 5120 KB steps and the log by 10%.
            str_sql = "
EXEC master.dbo.xp_create_subdir 'C:\BrareLin\Svc'

IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = 'BDDat')

BEGIN

CREATE DATABASE [BDDat]
     ON  PRIMARY
    ( NAME = N'BDDat_Data', FILENAME = N'C:\BrareLin\Svc\BDDat_Data.mdf' , SIZE = 5120KB , FILEGROWTH = 5120KB )
     LOG ON
    ( NAME = N'BDDat_Log', FILENAME = N'C:\BrareLin\Svc\BDDat_Log.ldf' , SIZE = 1024KB , FILEGROWTH = 10%);

ALTER DATABASE [BDDat] SET COMPATIBILITY_LEVEL = 100;
ALTER DATABASE [BDDat] SET ANSI_NULL_DEFAULT OFF;
ALTER DATABASE [BDDat] SET ANSI_NULLS OFF;
ALTER DATABASE [BDDat] SET ANSI_PADDING OFF;
ALTER DATABASE [BDDat] SET ANSI_WARNINGS OFF;
ALTER DATABASE [BDDat] SET ARITHABORT OFF;
ALTER DATABASE [BDDat] SET AUTO_CLOSE OFF;
ALTER DATABASE [BDDat] SET AUTO_SHRINK OFF;
ALTER DATABASE [BDDat] SET AUTO_CREATE_STATISTICS ON;
ALTER DATABASE [BDDat] SET AUTO_UPDATE_STATISTICS ON;
ALTER DATABASE [BDDat] SET CURSOR_CLOSE_ON_COMMIT OFF;
ALTER DATABASE [BDDat] SET CURSOR_DEFAULT  GLOBAL;
ALTER DATABASE [BDDat] SET CONCAT_NULL_YIELDS_NULL OFF;
ALTER DATABASE [BDDat] SET NUMERIC_ROUNDABORT OFF;
ALTER DATABASE [BDDat] SET QUOTED_IDENTIFIER OFF;
ALTER DATABASE [BDDat] SET RECURSIVE_TRIGGERS OFF;
ALTER DATABASE [BDDat] SET DISABLE_BROKER;
ALTER DATABASE [BDDat] SET AUTO_UPDATE_STATISTICS_ASYNC OFF;
ALTER DATABASE [BDDat] SET DATE_CORRELATION_OPTIMIZATION OFF;
ALTER DATABASE [BDDat] SET PARAMETERIZATION SIMPLE;
ALTER DATABASE [BDDat] SET READ_COMMITTED_SNAPSHOT OFF;
ALTER DATABASE [BDDat] SET READ_WRITE;
ALTER DATABASE [BDDat] SET RECOVERY SIMPLE;
ALTER DATABASE [BDDat] SET MULTI_USER;
ALTER DATABASE [BDDat] SET PAGE_VERIFY CHECKSUM;

END;"

            mStrBDDatConn = mStrBDDatConn

            ' This connection goes to master with a fixed 10-second timeout, because BDDat may not
            ' exist yet.
            Using _Read_Connection As New SqlConnection("Server=" & mStrSvcSvrSQL & ";uid=sa;pwd=YOUR_SA_PASSWORD;database=master;Connection Timeout=10")
                Using sqlcmd1 As New SqlCommand
                    sqlcmd1.Connection = _Read_Connection
                    sqlcmd1.CommandType = CommandType.Text
                    sqlcmd1.CommandText = str_sql
                    _Read_Connection.Open()
                    sqlcmd1.ExecuteNonQuery()

                    ' A separate batch, run after CREATE DATABASE has completed. USE switches this
                    ' same connection to BDDat.
                    str_sql = "
USE [BDDat];

IF NOT EXISTS(SELECT name FROM sys.filegroups WHERE is_default=1 AND name = N'PRIMARY') ALTER DATABASE [BDDat] MODIFY FILEGROUP [PRIMARY] DEFAULT;"
                    sqlcmd1.CommandText = str_sql
                    sqlcmd1.ExecuteNonQuery()

                    _Read_Connection.Close()
                End Using
            End Using

        Catch ex As Exception
            WriteErrorLog("Creating BDDat - " & ex.Message, False)
            Return False
        End Try

        'Actualizar tablas de BD

        Try

            Dim sqlConnection As New SqlConnection()
            Dim sqlCMD As New SqlCommand()

            sqlConnection = New SqlConnection() With {.ConnectionString = mStrBDDatConn}
            sqlConnection.Open()

            sqlCMD.Connection = sqlConnection

            '********************************************************************reportsData****************************
            If sqlConnection.GetSchema("Columns").Select("TABLE_NAME = 'reportsData'").Length = 0 Then

                str_sql = "
CREATE TABLE [dbo].[reportsData](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [cliente] [varchar](6) NULL,
    [sucursal] [varchar](3) NULL,
    [nombreComercial] [varchar](256) NULL,
    [descripcion] [varchar](256) NULL,
    [ipAddress] [varchar](30) NULL,
    [generateReportsVersion] [varchar](50) NULL,
    [ultimaActualizacion] [datetime] NULL,
    [horaCreacion] [datetime] NULL,
    [sistema] [varchar](20) NULL,
    [status] [int] NOT NULL,
    [status98] [int] NOT NULL,
    [GUID] [varchar](36) NULL,
    [reportesVector] [varchar](256) NULL,
    [reportesDatos] [varchar](max) NULL,
    [reportesDatosTemp] [varchar](max) NULL,
    [reportesDatos98] [varchar](max) NULL,
    [reportesDatos98Temp] [varchar](max) NULL,
 CONSTRAINT [PK_reportsData] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];


ALTER TABLE [dbo].[reportsData] ADD  CONSTRAINT [DF_reportsData_status]  DEFAULT ((0)) FOR [status];


ALTER TABLE [dbo].[reportsData] ADD  CONSTRAINT [DF_reportsData_status98]  DEFAULT ((0)) FOR [status98];"
                sqlCMD.CommandText = str_sql
                sqlCMD.ExecuteNonQuery()

            End If

            ' Read after the create above, so a freshly created reportsData already shows all
            ' three columns and the ALTERs below are skipped.
            Dim rds As DataTable = sqlConnection.GetSchema("Columns")

            If rds.Select("COLUMN_NAME = 'reportesDatosTemp' AND TABLE_NAME = 'reportsData'").Length = 0 Then
                str_sql = "ALTER TABLE reportsData ADD [reportesDatosTemp] VARCHAR(max) NULL;"
                sqlCMD.CommandText = str_sql
                sqlCMD.ExecuteNonQuery()
            End If

            If rds.Select("COLUMN_NAME = 'reportesDatos98' AND TABLE_NAME = 'reportsData'").Length = 0 Then
                str_sql = "ALTER TABLE reportsData ADD [reportesDatos98] VARCHAR(max) NULL;"
                sqlCMD.CommandText = str_sql
                sqlCMD.ExecuteNonQuery()
            End If

            If rds.Select("COLUMN_NAME = 'reportesDatos98Temp' AND TABLE_NAME = 'reportsData'").Length = 0 Then
                str_sql = "ALTER TABLE reportsData ADD [reportesDatos98Temp] VARCHAR(max) NULL;"
                sqlCMD.CommandText = str_sql
                sqlCMD.ExecuteNonQuery()
            End If

            '********************************************************************reportsStats****************************
            If sqlConnection.GetSchema("Columns").Select("TABLE_NAME = 'reportsStats'").Length = 0 Then

                str_sql = "
CREATE TABLE [dbo].[reportsStats](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [cliente] [varchar](6) NULL,
    [sucursal] [varchar](3) NULL,
    [nombreComercial] [varchar](256) NULL,
    [descripcion] [varchar](256) NULL,
    [fecha] [datetime] NULL,
    [dato] [varchar](2048) NULL,
    [sistema] [varchar](30) NULL,
    [ultimaActualizacion] [datetime] NULL,
    [dato2] [varchar](max) NULL,
    [dato3] [varchar](max) NULL,
 CONSTRAINT [PK_reportsStats] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];"
                sqlCMD.CommandText = str_sql
                sqlCMD.ExecuteNonQuery()

            End If


            sqlConnection.Close()

        Catch ex As Exception
            WriteErrorLog("Updating Table clients BDDat - " & ex.Message, False)
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Loads the suc = 0 parameter row into module variables, then the sucursales table and the
    ''' report list. Returns True only when that row exists. With no row it returns False, but the
    ''' branches and the list are still loaded.
    ''' </summary>
    Public Function ReadParamsDB() As Boolean

        Try
            Dim str_sql As String = "SELECT * FROM WebAPI_Pdv_Prm WHERE suc = 0"

            Using sQLiteConnection As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Using sqlCMD As New SQLiteCommand(str_sql, sQLiteConnection)

                    sQLiteConnection.Open()

                    Using sQLiteDataReader As SQLiteDataReader = sqlCMD.ExecuteReader()

                        If sQLiteDataReader.HasRows Then

                            While sQLiteDataReader.Read()

                                ' Columns are read by position, not by name. The positions follow
                                ' the layout that CreateSQLiteDatabase builds: first the nine
                                ' columns of its CREATE TABLE, then each ADD COLUMN in the order
                                ' it appears there, because SQLite appends an added column at the
                                ' end. Reordering those blocks, or adding a column anywhere but
                                ' after useOtpPass, shifts every later ordinal here. A new column
                                ' belongs at ordinal 65.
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
                                mBolRappiPago = sQLiteDataReader.ReadIntegerOrZero(58)
                                mStrPdvMeseroRappi = sQLiteDataReader.ReadStringOrEmpty(59).Trim
                                mStrPdvCajeroRappi = sQLiteDataReader.ReadStringOrEmpty(60).Trim
                                mStrPdvTerminalRappi = sQLiteDataReader.ReadStringOrEmpty(61).Trim
                                mStrPdvPrefNomCtaRappi = sQLiteDataReader.ReadStringOrEmpty(62).Trim
                                mStrPdvTipoVtaRappi = sQLiteDataReader.ReadStringOrEmpty(63).Trim

                                mBolUseOTPPass = sQLiteDataReader.ReadIntegerOrZero(64)

                            End While

                            ReadParamsDB = True

                        End If
                    End Using
                    sQLiteConnection.Close()
                End Using
            End Using


            ' Failures here are swallowed. dtSucursales stays a new empty table, and idxSucursales
            ' keeps its earlier value, as it also does when there are no rows.
            Try
                dtSucursales = New DataTable
                str_sql = "SELECT * FROM sucursales Order by Id"
                Using m_dbConnection As New SQLiteConnection(mStrSQLiteDataDBConnString)
                    Dim da As New SQLiteDataAdapter(str_sql, m_dbConnection)
                    da.Fill(dtSucursales)
                End Using

                If dtSucursales.Rows.Count > 0 Then
                    ' Column 1 of sucursales is sucursal (column 0 is id), so the index is keyed
                    ' by branch code.
                    idxSucursales = SubsFunc_Generic.BuildIndex(dtSucursales, 1)
                End If
            Catch ex As Exception
            End Try

            'Crear lista de reportes posibles.
            CreateReportsList()

        Catch ex As Exception
            WriteErrorLog("ReadParamsDB - " & ex.Message, False)
            logger.Error("Logger ReadParamsDB", ex)
            ReadParamsDB = False
        End Try

    End Function

    Public Sub CreateReportsList()
        Try
            ' Keys are report numbers. Each value holds the two-digit code and the report name.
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

            mDicReportsInt.Clear()
            mDicGeneratedReportsInt.Clear()

            mDicReportsInt = SortedDictionaryReportsInt.[Select](Function(x) x).ToDictionary(Function(p) p.Key, Function(p) p.Value)
            ' Two separate dictionaries, but their String() values are the same array objects.
            ' Changing an element through one shows in the other.
            mDicGeneratedReportsInt = SortedDictionaryReportsInt.[Select](Function(x) x).ToDictionary(Function(p) p.Key, Function(p) p.Value)


        Catch ex As Exception
            WriteErrorLog("Error creating reportslist - " & ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the text of the key column to its row. When a key repeats, the last row wins.
    ''' </summary>
    Public Function BuildIndex(ByVal table As DataTable, ByVal keyColumnIndex As Integer) As Dictionary(Of String, DataRow)

        Dim index As New Dictionary(Of String, DataRow)(table.Rows.Count)
        For Each row As DataRow In table.Rows
            index(CStr(row(keyColumnIndex))) = row
        Next
        BuildIndex = index


    End Function

    ''' <summary>
    ''' Warn or Error goes to the main logger, and the message always goes to the error-to-send
    ''' logger at Error level. Before ReadCFGJSONFile sets up the loggers, the call throws and the
    ''' message goes to the fallback file below.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal str As String, Optional warn As Boolean = False)
        Try

            If warn = True Then
                logger.Warn(str)
            Else
                logger.Error(str)
            End If

            LordaTec_ErrorToSendLogger.Error(str)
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

    Public Sub WriteVtaXSucLog(ByVal str As String)

        Try

            Directory.CreateDirectory(mPathDocsPdv & "Logs\VtaxSuc")

            Dim ldate = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss:ffff")
            ' One file per calendar day, opened for append.
            Dim sw As StreamWriter = New StreamWriter(mPathDocsPdv & "Logs\VtaxSuc\VtaxSuc " & DateTime.Now.ToString("yyyy-MM-dd") & ".log", True)

            sw.WriteLine("<<- " & ldate & " ->> " & str)
            sw.Close()

            'Borrar Old Files
            Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(mPathDocsPdv & "Logs\VtaxSuc")

            For Each finfo As IO.FileInfo In di.GetFiles("*.log")
                ' TimeSpan.Days counts whole days, so a file last written 31 days and 23 hours ago
                ' stays. It is deleted once 32 full days have passed. The sweep runs on every
                ' write.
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

    Public Sub WriteLogFile(ByVal strFileName As String, ByVal strW As String)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(strFileName))
            Dim ldate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fffffff")
            ' Opened without append, so the file holds only the latest entry. Errors are
            ' swallowed.
            Dim sw As StreamWriter = New StreamWriter(strFileName, False)
            sw.WriteLine(ldate & vbCrLf & strW)
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub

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

    Public Sub WriteRappiLog(ByVal strMsg As String, ByVal intLevel As Integer, Optional ex1 As Exception = Nothing)

        Try
            ' Levels 0 to 4 map to Debug through Fatal, and any other value writes nothing. ex1 is
            ' attached only at levels 3 and 4.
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
    ''' Changes the table in place and returns the same instance. Null strings become "", and every
    ''' row it writes to is marked Modified.
    ''' </summary>
    Friend Function Trim_Datatable(dt As DataTable) As DataTable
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

    Public Function CompressString(text As String) As Byte()
        ' ASCII encoding turns every character outside ASCII into '?', so accented text does not
        ' survive the round trip.
        Dim buffer() As Byte = System.Text.Encoding.ASCII.GetBytes(text)
        Dim ms As New MemoryStream()

        Dim zs As New System.IO.Compression.GZipStream(ms,
                          System.IO.Compression.CompressionMode.Compress)
        zs.Write(buffer,
           0, buffer.Length)
        ' The gzip trailer is written on Close, so ToArray must come after it.
        ' MemoryStream.ToArray still works on a closed stream.
        zs.Close()

        Return ms.ToArray
    End Function

    Public Function DecompressString(data As Byte()) As String

        Dim ms As New MemoryStream(data, False)
        Dim zs As New System.IO.Compression.GZipStream(ms,
                            System.IO.Compression.CompressionMode.Decompress)
        ' StreamReader decodes as UTF-8 by default, which reads ASCII bytes unchanged.
        Dim sr As New StreamReader(zs)
        Dim text As String = sr.ReadToEnd()
        zs.Close()

        Return text
    End Function

    ''' <summary>
    ''' Treats dteDate as wall-clock time and counts seconds from the epoch literal with no
    ''' time-zone conversion. One hour is taken off when dteDate falls in daylight saving time.
    ''' Example: one minute after the epoch, outside daylight time, gives "60".
    ''' </summary>
    Public Function TimeToUnix(ByVal dteDate As Date) As String
        If dteDate.IsDaylightSavingTime = True Then 'if time is daylightsaving add an hour (or minus an hour depends on your time zone)
            dteDate = DateAdd(DateInterval.Hour, -1, dteDate)
        End If
        TimeToUnix = DateDiff(DateInterval.Second, #1/1/1970#, dteDate)
    End Function

    Public Function UnixToTime(ByVal strUnixTime As String) As DateTime
        ' Val reads only the leading number, so non-numeric text gives 0, the epoch itself.
        Dim dteDate As Date = DateAdd(DateInterval.Second, Val(strUnixTime), #1/1/1970#)
        If dteDate.IsDaylightSavingTime = True Then 'if time is daylightsaving add an hour (or minus an hour depends on your time zone)
            dteDate = DateAdd(DateInterval.Hour, 1, dteDate)
        End If
        UnixToTime = dteDate
    End Function

    ''' <summary>
    ''' Extracts reps.zip and copies the files of its top-level reps folder into Reps\Rpt,
    ''' overwriting. Returns False when the temporary folder cannot be removed, even if every copy
    ''' succeeded. A single failed copy is logged and does not change the result.
    ''' </summary>
    Public Function CheckRPTFiles() As Boolean

        Dim bolRet As Boolean = False

        Try
            Dim pdvPath As String = mPathDocsPdv & "Reps\Rpt"
            Dim strCompressedFile As String
            Try
                If String.IsNullOrEmpty(CurrentDir) Then
                    ' CodeBase is a file URI; LocalPath turns it into a plain path.
                    CurrentDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
                    CurrentDir = (New Uri(CurrentDir)).LocalPath
                End If

            Catch ex As Exception
                Return False
            End Try

            Try

                If mBolOwin Then
                    strCompressedFile = CurrentDir & "\reps.zip"
                Else
                    ' PhysicalApplicationPath ends in a backslash, so bin\ is appended directly.
                    strCompressedFile = HttpContext.Current.Request.PhysicalApplicationPath.ToString() & "bin\reps.zip"
                End If
            Catch ex As Exception
                strCompressedFile = CurrentDir & "\reps.zip"
            End Try

            ' A fresh GUID folder per call keeps concurrent extractions apart.
            Dim _mPathTmpA As String = mPathDocsPdv & "Reps\" & System.Guid.NewGuid.ToString()

            Directory.CreateDirectory(pdvPath)
            Directory.CreateDirectory(_mPathTmpA)

            If Extract7zLocal(strCompressedFile, _mPathTmpA) Then

                Try
                    ' Only files directly under reps are copied; subfolders are not.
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

    Public Function Extract7zLocal(ByVal strZipname As String, ByVal strTargetDir As String, Optional strFiles As String = "") As Boolean
        Try
            Extract7zLocal = _7zUn7zLocal(strZipname, strTargetDir, strFiles)
        Catch ex As Exception
            WriteErrorLog("Extract7z - " & ex.Message, False)
            Extract7zLocal = False
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when z7za.exe is missing from CurrentDir or starting the process throws.
    ''' True means the process ran, not that extraction succeeded. The exit code is left in
    ''' mExitCode, and the output in mStr7zMsg and mStr7zMsgError.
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
            ' -y answers yes to prompts, -bb3 sets the output detail, x extracts with full paths,
            ' -r recurses, and -o takes the target with no space before it. strFiles is appended
            ' with no separator, so callers pass it starting with a space.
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
            While Not sOut.EndOfStream
                Dim s As String = sOut.ReadLine()
                mStr7zMsg += s & vbCrLf
            End While
            While Not sErr.EndOfStream
                Dim s As String = sErr.ReadLine()
                mStr7zMsgError += s & vbCrLf
            End While

            sIn.Close()
            p.WaitForExit()
            mExitCode = p.ExitCode
            p.Close()
            Dim strArchivo As String = New DirectoryInfo(strDest).Name

            ' The debug log is named after the last folder of strDest, which is a GUID for the
            ' callers above.
            If mBolDebug Then WriteLogFile(mPathDocsPdv & "zLogs\Unzip_" & strArchivo & ".log", mStr7zMsg)

            _7zUn7zLocal = True
        Catch ex As Exception
            WriteErrorLog("_7zUn7zLocal - " & ex.Message, False)
            _7zUn7zLocal = False
        End Try
    End Function

    ''' <summary>
    ''' Unpacks Rfc.zip and copies each file to the same relative path under mPathDocsPdv, only when
    ''' the target does not exist, so existing files there are kept. The archive's folders must
    ''' match that layout. File.Copy does not create folders, so targets outside the folders created
    ''' below fail and are logged.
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
                Dim strNewFileName As String = strFile.Replace(_mPathTmpA & "\", "")
                Try
                    If Not File.Exists(mPathDocsPdv & strNewFileName) Then File.Copy(strFile, mPathDocsPdv & strNewFileName, False)
                Catch ex As Exception
                    WriteErrorLog("CheckBaseFiles Files - " & ex.Message, False)
                End Try
            Next

        End If
        ' Outside any Try, so a failed delete reaches the caller. So does a Nothing HttpContext in
        ' the path choice above.
        Directory.Delete(_mPathTmpA, True)

        If bolCer Then

            '''''Cer'''''

            ''''''''''''''''''Pfx''''''''
            Dim strCerPfx As String
            Dim strCerPfx2 As String

            Try
                ' The whole path is lowered, and every ".cer" in it, not only the extension,
                ' becomes ".pfx". Example: C:\Fe\Sello.CER gives c:\fe\sello.pfx.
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

            ' Existing targets are never overwritten; each copy in this block runs only when its
            ' target is missing.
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

    Public Function SetBolAllReports(st As Integer) As Boolean
        Try
            Using sQLiteConnection As New SQLiteConnection(mStrSQLiteDataDBConnString)
                ' Updates only the suc = 0 parameter row.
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
    ''' Fills String, DateTime, Decimal and Int32 columns; columns of other types keep the new row's
    ''' defaults. The row is appended, and the same table is returned. On error a new empty table is
    ''' returned instead of the input.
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

            dt.Rows.InsertAt(dr, dt.Rows.Count())
            Return dt

        Catch ex As Exception
            Return New DataTable
        End Try
    End Function

    Public Function MakeMca() As DataTable

        Dim mca As New DataTable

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

    Public Function IsValidJson(strInput As String) As Boolean
        If String.IsNullOrWhiteSpace(strInput) Then
            Return False
        End If
        strInput = strInput.Trim()
        ' Only objects and arrays pass. Bare values such as 5 or "x" are rejected before parsing.
        ' Every failure logs the whole input.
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

End Module
