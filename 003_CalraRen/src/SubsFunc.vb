Imports System.Data.SqlClient
Imports System.Data.SQLite

''' <summary>
''' Request cardex, catalogue loads from BDPdv and the day-backup helpers that the request
''' classes share.
''' </summary>
Public Module SubsFunc

    ''' <summary>
    ''' Writes one row to the cardex table of the SQLite store: the request, its result, the
    ''' caller's address (mIp) and user, and the body or key the request carried. A failed insert
    ''' is only logged, so the request itself is never failed by its cardex entry.
    ''' </summary>
    Public Sub AddToCardex(ByVal uri As String, ByVal method As String, ByVal status As Object, ByVal statusMsg As String, ByVal userid As Object, ByVal username As String, Optional ByVal body As String = "")
        Try
            Using cnn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                cnn.Open()
                Using cmd As New SQLiteCommand("INSERT INTO cardex (requestUri, method, status, statusMsg, ipaddr, userid, username, body) VALUES (@requestUri, @method, @status, @statusMsg, @ipaddr, @userid, @username, @body)", cnn)
                    cmd.Parameters.AddWithValue("@requestUri", If(uri, ""))
                    cmd.Parameters.AddWithValue("@method", If(method, ""))
                    cmd.Parameters.AddWithValue("@status", Val(status))
                    cmd.Parameters.AddWithValue("@statusMsg", If(statusMsg, ""))
                    cmd.Parameters.AddWithValue("@ipaddr", If(mIp, ""))
                    cmd.Parameters.AddWithValue("@userid", CInt(Val(userid)))
                    cmd.Parameters.AddWithValue("@username", If(username, ""))
                    cmd.Parameters.AddWithValue("@body", If(body, ""))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            WriteErrorLog("AddToCardex - " & ex.Message, False, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one row to cardexReports: which report and branch was asked for, by which app user
    ''' and device, and how it ended.
    ''' </summary>
    Public Sub AddToReportsCardex(ByVal uri As String, ByVal method As String, ByVal status As Object, ByVal statusMsg As String, ByVal userid As Object, ByVal username As String, ByVal report As String, ByVal branch As String, ByVal appuserid As String, ByVal appdeviceid As String)
        Try
            Using cnn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                cnn.Open()
                Using cmd As New SQLiteCommand("INSERT INTO cardexReports (report, branch, userID, deviceID, requestUri, method, status, statusMsg, ipaddr, usernameid, username) VALUES (@report, @branch, @userID, @deviceID, @requestUri, @method, @status, @statusMsg, @ipaddr, @usernameid, @username)", cnn)
                    cmd.Parameters.AddWithValue("@report", If(report, ""))
                    cmd.Parameters.AddWithValue("@branch", If(branch, ""))
                    cmd.Parameters.AddWithValue("@userID", If(appuserid, ""))
                    cmd.Parameters.AddWithValue("@deviceID", If(appdeviceid, ""))
                    cmd.Parameters.AddWithValue("@requestUri", If(uri, ""))
                    cmd.Parameters.AddWithValue("@method", If(method, ""))
                    cmd.Parameters.AddWithValue("@status", Val(status))
                    cmd.Parameters.AddWithValue("@statusMsg", If(statusMsg, ""))
                    cmd.Parameters.AddWithValue("@ipaddr", If(mIp, ""))
                    cmd.Parameters.AddWithValue("@usernameid", CInt(Val(userid)))
                    cmd.Parameters.AddWithValue("@username", If(username, ""))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            WriteErrorLog("AddToReportsCardex - " & ex.Message, False, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the configuration (servers, licences, connection strings) and the branch table
    ''' PdvSuc of BDPdv into dtPdvSuc. Returns False when either step fails, with mDllMsg set.
    ''' </summary>
    Public Function GetPdvSqlServerData() As Boolean
        Try
            If Not ReadCFGJSONFile().Result Then Return False
            Dim dt As New DataTable
            Using cnn As New SqlConnection(mStrBDPdvConn)
                Using da As New SqlDataAdapter("SELECT * FROM PdvSuc", cnn)
                    da.Fill(dt)
                End Using
            End Using
            dtPdvSuc = Trim_Datatable(dt)
            Return True
        Catch ex As Exception
            mDllMsg = "GetPdvSqlServerData - " & ex.Message
            WriteErrorLog(mDllMsg, False, ex)
            Return False
        End Try
    End Function

    Public Async Function GetPdvSqlServerDataAsync() As Task(Of Boolean)
        Return Await Task.Run(Function() GetPdvSqlServerData())
    End Function

    ''' <summary>
    ''' Fills a table with "SELECT * FROM" the given BDPdv table, strings trimmed.
    ''' </summary>
    Private Async Function PdvCatalogue(ByVal table As String) As Task(Of DataTable)
        Dim dt As New DataTable
        Using cnn As New SqlConnection(mStrBDPdvConn)
            Using da As New SqlDataAdapter("SELECT * FROM " & table, cnn)
                Await Task.Run(Function() da.Fill(dt))
            End Using
        End Using
        Return Trim_Datatable(dt)
    End Function

    ''' <summary>
    ''' The PLU catalogue PdvPlu; idxPlu is keyed by PLU code (column 0).
    ''' </summary>
    Public Async Function PluCatDataTable() As Task(Of DataTable)
        Dim dt As DataTable = Await PdvCatalogue("PdvPlu")
        idxPlu = BuildIndex(dt, 0)
        Return dt
    End Function

    ''' <summary>
    ''' The employee catalogue PdvEmp; idxEmp is keyed by employee code (column 0).
    ''' </summary>
    Public Async Function EmpCatDataTable() As Task(Of DataTable)
        Dim dt As DataTable = Await PdvCatalogue("PdvEmp")
        idxEmp = BuildIndex(dt, 0)
        Return dt
    End Function

    ''' <summary>
    ''' The terminal catalogue PdvPos; idxPos is keyed by terminal code (column 0).
    ''' </summary>
    Public Async Function PosCatDataTable() As Task(Of DataTable)
        Dim dt As DataTable = Await PdvCatalogue("PdvPos")
        idxPos = BuildIndex(dt, 0)
        Return dt
    End Function

    ''' <summary>
    ''' The till's parameter row PdvPrm ('0001').
    ''' </summary>
    Public Async Function ParamsDatatable() As Task(Of DataTable)
        Return Await PdvCatalogue("PdvPrm")
    End Function

    ''' <summary>
    ''' Reads the invoicing parameter row '0001' of BDRfc (RfcParametros) for the ticket lookups:
    ''' the flag vector mVecRfc (column 43). Returns False when the row cannot be read.
    ''' </summary>
    Public Function ReadRfcParametros() As Boolean
        Try
            Using cnn As New SqlConnection(mStrBDRfcConn)
                Using cmd As New SqlCommand("SELECT * FROM RfcParametros WHERE RfcParametros_ClaveParametros = @cve", cnn)
                    cmd.Parameters.AddWithValue("@cve", "0001")
                    cnn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If Not dr.Read() Then
                            mDllMsg = "RfcParametros 0001 no encontrado."
                            Return False
                        End If
                        mVecRfc = dr.ReadStringOrEmpty(43, StrDup(100, "0")).Trim.PadRight(100, "0"c)
                    End Using
                End Using
            End Using
            Return True
        Catch ex As Exception
            mDllMsg = "ReadRfcParametros - " & ex.Message
            WriteErrorLog(mDllMsg, False, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CFDI 4.0 takes the name without its company-type ending: "COMERCIAL SA DE CV" and
    ''' "Comercial, S.A. de C.V." both give "COMERCIAL". Only a trailing company type is removed.
    ''' </summary>
    Public Function CleanNamesSocMerc(ByVal strName As String) As String
        If String.IsNullOrEmpty(strName) Then Return String.Empty
        Dim name As String = System.Text.RegularExpressions.Regex.Replace(strName.Trim.ToUpper, "\s+", " ")
        Dim pattern As String = "[\s,]+(S\.?\s?A\.?\s?P\.?\s?I\.?\s?DE\s?C\.?\s?V\.?|S\.?\s?A\.?\s?DE\s?C\.?\s?V\.?|S\.?\s?DE\s?R\.?\s?L\.?\s?DE\s?C\.?\s?V\.?|S\.?\s?DE\s?R\.?\s?L\.?|S\.?\s?C\.?\s?DE\s?R\.?\s?L\.?|S\.?\s?A\.?\s?B\.?|S\.?\s?A\.?|S\.?\s?C\.?|A\.?\s?C\.?)\s*$"
        Return System.Text.RegularExpressions.Regex.Replace(name, pattern, "").Trim
    End Function

    ''' <summary>
    ''' Drops a restored day database on the till's server; True when it is gone (or was never
    ''' there).
    ''' </summary>
    Public Function SQLCmdDrop(dbName As String) As Boolean
        Dim strCon As String = "Server=" & mStrPdvSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";Connection Timeout=" & mIntSQLTimeOut
        Dim strDbLiteral As String = Replace(dbName, "'", "''")
        Dim strDbIdentifier As String = Replace(dbName, "]", "]]")
        Dim strStatement As String = "
    USE master

    IF EXISTS(SELECT * FROM SYS.DATABASES WHERE NAME = '" & strDbLiteral & "')
    BEGIN
       ALTER DATABASE [" & strDbIdentifier & "]
       SET SINGLE_USER WITH ROLLBACK IMMEDIATE
       DROP DATABASE [" & strDbIdentifier & "]
       SELECT 1
    END
    ELSE
    SELECT 0"
        Try
            Using cn As New SqlConnection(strCon)
                cn.Open()
                Using SQLCmd As New SqlCommand(strStatement, cn)
                    SQLCmd.ExecuteScalar()
                End Using
            End Using
            Return True
        Catch ex As Exception
            WriteErrorLog("SQLCmdDrop - " & ex.Message, False, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Attaches a day database from the files a backup was extracted to: strPath\bdpdv\
    ''' &lt;name before the first "_"&gt;_Data.MDF and _Log.LDF. Without a path the folder is
    ''' tmpBD\&lt;dbName&gt;\ under mPathDocsPdv, where the ticket lookup extracts it.
    ''' </summary>
    Public Function SqlCmdAttach(dbName As String, Optional strPath As String = "") As Boolean
        If String.IsNullOrEmpty(strPath) Then strPath = mPathDocsPdv & "tmpBD\" & dbName & "\"
        Dim strFileData As String = strPath & "bdpdv\" & dbName.Split("_"c)(0) & "_Data.MDF"
        Dim strFileLog As String = strPath & "bdpdv\" & dbName.Split("_"c)(0) & "_Log.LDF"
        If Not System.IO.File.Exists(strFileData) OrElse Not System.IO.File.Exists(strFileLog) Then
            WriteErrorLog("SqlCmdAttach - Archivo " & strFileData & " No Encontrado!!", False)
            Return False
        End If
        Dim strDbIdentifier As String = Replace(dbName, "]", "]]")
        Dim strStatement As String = "
                        USE master

                        CREATE DATABASE [" & strDbIdentifier & "] ON
                        (FILENAME = '" & Replace(strFileData, "'", "''") & "'),
                        (FILENAME = '" & Replace(strFileLog, "'", "''") & "')
                        FOR ATTACH

                        ALTER AUTHORIZATION ON DATABASE::[" & strDbIdentifier & "] TO SA"
        Try
            Using cn As New SqlConnection("Server=" & mStrPdvSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";Connection Timeout=" & mIntSQLTimeOut)
                cn.Open()
                Using Cmd As New SqlCommand(strStatement, cn)
                    Cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            WriteErrorLog("SqlCmdAttach - " & ex.Message, False, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Extracts an archive with the bundled 7-Zip (see Extract7zLocal), which sits beside this
    ''' library: the web service sets no CurrentDir of its own.
    ''' </summary>
    Public Function Extract7z(ByVal strZipname As String, ByVal strTargetDir As String, Optional strFiles As String = "") As Boolean
        If String.IsNullOrEmpty(CurrentDir) Then CurrentDir = System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
        Return Extract7zLocal(strZipname, strTargetDir, strFiles)
    End Function

End Module
