Imports System.Data.SQLite
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports Microsoft.Owin.Hosting
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports IxmeLin
Imports IxmeLin.WebApi_VarsSubsFunc

''' <summary>
''' Once per run: the SQL Server stand-in on a free port loaded with every db/*.sql and then every
''' seed/*.sql (name order); the back end's documents root in a fresh temp folder, its settings
''' (BDPdvCfg.json, the parameters row of PdvData.db, the users store's params) naming the
''' stand-in; the JWT parameters and the users store (an admin and a read-only user) in that
''' folder too, put back on dispose; the service through Startup on a free port.
''' </summary>
Public Class SqlFixture
    Implements IDisposable

    Public Const Licence As String = "000999"
    Public Const ApiKey As String = "0123456789ABCDEF0123456789ABCDEF"
    Public ReadOnly SqlPort As Integer = FreePort()
    Public ReadOnly SqlServer As String
    Public ReadOnly BaseUrl As String
    Public ReadOnly Client As HttpClient
    Public ReadOnly DocsRoot As String = Path.Combine(Path.GetTempPath(), "IxmeLin.Tests." & Guid.NewGuid.ToString("N")) & "/"
    Private ReadOnly sqlProc As Process
    Private ReadOnly usersFiles As String() = {mStrJWTParametersFile, mStrSQLiteDBFile, mStrSQLiteConnString}
    Private ReadOnly host As IDisposable

    Public Sub New()
        Directory.CreateDirectory(DocsRoot & "sql")
        SqlServer = "127.0.0.1," & SqlPort

        ' BDRfc and BDAnv scripts name no database: the year's database of the licence, named as
        ' the back end names it.
        Dim year = If(Date.Now.ToString("dd-MM") = "01-01", Date.Now.Year - 1, Date.Now.Year)
        Dim args As New StringBuilder($"--port {SqlPort} --data ""{DocsRoot}sql""")
        For Each f In Directory.GetFiles(Path.Combine(Root, "db"), "*.sql").OrderBy(Function(x) x, StringComparer.Ordinal)
            Dim name = Path.GetFileNameWithoutExtension(f)
            If name = "BDRfc" OrElse name = "BDAnv" Then
                Dim db = $"{name}_{Licence}_{year}"
                Dim copy = $"{DocsRoot}{db}.sql"
                File.WriteAllText(copy, $"CREATE DATABASE {db}{vbLf}GO{vbLf}USE {db}{vbLf}GO{vbLf}" & File.ReadAllText(f))
                f = copy
            End If
            args.Append($" --init ""{f}""")
        Next
        For Each f In Directory.GetFiles(Path.Combine(Root, "tests", "IxmeLin.Tests", "seed"), "*.sql").OrderBy(Function(x) Path.GetFileName(x), StringComparer.Ordinal)
            args.Append($" --init ""{Path.GetFullPath(f)}""")
        Next

        sqlProc = StartStandIn("sqlserver", args.ToString(), SqlPort)

        ' The documents root away from the system drive's, as Init.Tests does.
        CalraRen.Vars.mPathDocs = DocsRoot & "SierraDocs\"
        CalraRen.Vars.mPathDocsPdv = CalraRen.Vars.mPathDocs & "WebApi_Pdv\"
        CalraRen.Vars.mPathCfgFile = CalraRen.Vars.mPathDocsPdv & "Cfg\BDPdvCfg.json"
        CalraRen.Vars.mStrSQLiteDataDBFile = CalraRen.Vars.mPathDocsPdv & "Data\PdvData.db"
        CalraRen.Vars.mStrSQLiteDataDBConnString = "Data Source=" & CalraRen.Vars.mStrSQLiteDataDBFile & ";Version=3;New=False;Compress=True;"

        ' A first read makes the data store and the settings file with their defaults; then both
        ' name the stand-in.
        CalraRen.SubsFunc_Generic.ReadCFGJSONFile(False, "", False).Wait()
        Dim cfg = JObject.Parse(File.ReadAllText(CalraRen.Vars.mPathCfgFile))
        cfg("pdvsqlserver") = SqlServer
        cfg("licencia") = Licence
        File.WriteAllText(CalraRen.Vars.mPathCfgFile, cfg.ToString())
        Using conn As New SQLiteConnection(CalraRen.Vars.mStrSQLiteDataDBConnString)
            Using cmd As New SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET sqlServer = @s, vipServer = @s, cerServer = @s, rfcServer = @s, svcServer = @s,
                anvServer = @s, delServer = @s, opeServer = @s, segServer = @s, webServer = @s, appServer = @s,
                license = @l, vipLic = @l, cerLic = @l, rfcLic = @l, anvLic = @l, opeLic = @l WHERE suc = 0", conn)
                cmd.Parameters.AddWithValue("@s", SqlServer)
                cmd.Parameters.AddWithValue("@l", Licence)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
        CalraRen.SubsFunc_Generic.ReadCFGJSONFile(False, "", False).Wait()

        ' The service's JWT parameters and users store in the temp folder too (another run in
        ' this folder keeps its own), its params naming the stand-in.
        mStrJWTParametersFile = DocsRoot & "WebApi/Cfg/JWT_Parameters.json"
        mStrSQLiteDBFile = DocsRoot & "WebApi/Data/" & mStrSQLiteDBFileName
        mStrSQLiteConnString = "Data Source=" & mStrSQLiteDBFile & ";Version=3;New=False;Compress=True;"
        Directory.CreateDirectory(Path.GetDirectoryName(mStrJWTParametersFile))
        File.WriteAllText(mStrJWTParametersFile, Newtonsoft.Json.JsonConvert.SerializeObject(New JWT_Data With {
            .JWT_SECRET_KEY = GenerateRandomBytesToHex(64), .JWT_ISSUER_TOKEN = "https://localhost", .JWT_AUDIENCE_TOKEN = "https://localhost",
            .JWT_EXPIRE_MINUTES = 5, .JWT_SQL_SERVER = SqlServer, .API_KEY = ApiKey}))
        If File.Exists(mStrSQLiteDBFile) Then File.Delete(mStrSQLiteDBFile)
        Create_db(False).Wait()
        Using conn As New SQLiteConnection(mStrSQLiteConnString)
            Using cmd As New SQLiteCommand("INSERT INTO users (username, name, password, email, role, status, roleId) VALUES
                ('admin', 'Admin', @pw, 'admin@example.com', 'admins', 1, 9), ('lector', 'Lector', @pw, 'lector@example.com', 'readonly', 1, 1);
                UPDATE params SET BDPdvSQL = @s, BDSvcSQL = @s WHERE id = 1;", conn)
                cmd.Parameters.AddWithValue("@pw", SimpleHash.ComputeHash("secret1", "SHA256", Nothing))
                cmd.Parameters.AddWithValue("@s", SqlServer)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Dim port = FreePort()
        BaseUrl = "http://127.0.0.1:" & port
        host = WebApp.Start(Of Startup)(BaseUrl)
        Client = New HttpClient With {.BaseAddress = New Uri(BaseUrl), .Timeout = TimeSpan.FromSeconds(60)}
    End Sub

    ''' <summary>A v1 bearer token of the users store's user (admin: role admins, roleId 9).</summary>
    Public Function Token(Optional user As String = "admin", Optional password As String = "secret1") As String
        Return PostToken("authenticate", $"{{""username"":""{user}"",""password"":""{password}""}}")
    End Function

    ''' <summary>A v2 bearer token of a server of the till (PdvEmp), for a terminal.</summary>
    Public Function TokenV2(server As String, password As String, Optional terminal As String = "") As String
        Return PostToken("v2/authenticate", $"{{""username"":""{server}"",""password"":""{password}"",""pdvapi"":true,""terminal"":""{terminal}""}}")
    End Function

    Private Function PostToken(route As String, body As String) As String
        Dim resp = Client.PostAsync(route, New StringContent(body, Encoding.UTF8, "application/json")).Result
        Dim text = resp.Content.ReadAsStringAsync().Result
        If resp.StatusCode <> HttpStatusCode.OK Then Throw New InvalidOperationException(route & ": " & CInt(resp.StatusCode) & " " & text)
        Return JObject.Parse(text)("access_token").ToString()
    End Function

    ''' <summary>Sends a request with an optional bearer token and JSON body.</summary>
    Public Function Send(method As HttpMethod, route As String, Optional bearer As String = Nothing, Optional json As String = Nothing) As HttpResponseMessage
        Dim req As New HttpRequestMessage(method, route)
        If bearer IsNot Nothing Then req.Headers.TryAddWithoutValidation("Authorization", "Bearer " & bearer)
        If json IsNot Nothing Then req.Content = New StringContent(json, Encoding.UTF8, "application/json")
        Return Client.SendAsync(req).Result
    End Function

    ''' <summary>The first column of the first row of a query on the stand-in (database db).</summary>
    Public Function Scalar(db As String, sql As String) As Object
        Using cn As New SqlClient.SqlConnection($"Server={SqlServer};uid=sa;pwd=x;database={db}")
            cn.Open()
            Using cmd As New SqlClient.SqlCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            host?.Dispose()
        Catch ex As Exception
        End Try
        Try
            If Not sqlProc.HasExited Then sqlProc.Kill()
            sqlProc.WaitForExit(5000)
        Catch ex As Exception
        End Try
        mStrJWTParametersFile = usersFiles(0) : mStrSQLiteDBFile = usersFiles(1) : mStrSQLiteConnString = usersFiles(2)
        Try
            Directory.Delete(DocsRoot, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

<CollectionDefinition("Sql")>
Public Class SqlCollection
    Implements ICollectionFixture(Of SqlFixture)
End Class
