Imports System.Data.SQLite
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
''' Starts the service's OWIN pipeline (Startup) on 127.0.0.1 with its JWT parameters file and a
''' fresh users store holding an admin and a read-only user.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Const BaseUrl As String = "http://127.0.0.1:9310"
    Public Const ApiKey As String = "0123456789ABCDEF0123456789ABCDEF"
    Public ReadOnly Host As IDisposable

    Public Sub New()
        ' The JWT parameters file and the users store are written before the host starts, so the
        ' first request finds the random secret key, issuer, audience, five-minute expiry and API
        ' key set here.
        Directory.CreateDirectory(Path.GetDirectoryName(mStrJWTParametersFile))
        File.WriteAllText(mStrJWTParametersFile, Newtonsoft.Json.JsonConvert.SerializeObject(New JWT_Data With {
            .JWT_SECRET_KEY = GenerateRandomBytesToHex(64), .JWT_ISSUER_TOKEN = "https://localhost", .JWT_AUDIENCE_TOKEN = "https://localhost",
            .JWT_EXPIRE_MINUTES = 5, .API_KEY = ApiKey}))
        ' Deleting the old store first means Create_db builds empty tables, so the store holds
        ' only the two users inserted below.
        If File.Exists(mStrSQLiteDBFile) Then File.Delete(mStrSQLiteDBFile)
        Create_db(False).Wait()
        Using conn As New SQLiteConnection(mStrSQLiteConnString)
            Using cmd As New SQLiteCommand("INSERT INTO users (username, name, password, email, role, status, roleId) VALUES
                ('admin', 'Admin', @pw, 'admin@example.com', 'admins', 1, 9), ('lector', 'Lector', @pw, 'lector@example.com', 'readonly', 1, 1);", conn)
                ' Both rows share one hash parameter, so TokenOf can post the password secret1 for
                ' either admin or lector.
                cmd.Parameters.AddWithValue("@pw", SimpleHash.ComputeHash("secret1", "SHA256", Nothing))
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The returned handle is the only way to stop the listener; Dispose releases it, freeing
        ' port 9310 after the class's tests.
        Host = WebApp.Start(Of Startup)(BaseUrl)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Dispose()
    End Sub
End Class

Public Class ServiceTests
    Implements IClassFixture(Of ServiceFixture)

    ''' <summary>
    ''' Routes such as "testget" resolve against BaseUrl, so each helper passes only the path.
    ''' </summary>
    Private ReadOnly client As New HttpClient With {.BaseAddress = New Uri(ServiceFixture.BaseUrl)}

    Private Function PostToken(path As String, body As String) As HttpResponseMessage
        Return client.PostAsync(path, New StringContent(body, Encoding.UTF8, "application/json")).Result
    End Function

    ''' <summary>
    ''' The JSON is built by concatenation, so a user name holding a quote would break it; the tests
    ''' pass only admin and lector.
    ''' </summary>
    Private Function TokenOf(user As String) As JObject
        Return JObject.Parse(PostToken("authenticate", "{""username"":""" & user & """,""password"":""secret1""}").Content.ReadAsStringAsync().Result)
    End Function

    ''' <summary>
    ''' A Nothing header sends the request bare. TryAddWithoutValidation lets the Authorization and
    ''' X-Api-Key values through without the client parsing their format.
    ''' </summary>
    Private Function GetWith(path As String, header As String, value As String) As HttpResponseMessage
        Dim req As New HttpRequestMessage(HttpMethod.Get, path)
        If header IsNot Nothing Then req.Headers.TryAddWithoutValidation(header, value)
        Return client.SendAsync(req).Result
    End Function

    ' authenticate with a good password: a token that opens testget; the call is in the tokens
    ' cardex (validations) and in the activity log.
    <Fact>
    Public Sub Authenticate_GoodPassword_TokenOpensTestget()
        Dim token As JObject = TokenOf("admin")
        Assert.Equal("bearer", token("token_type").ToString())
        Dim resp = GetWith("testget", "Authorization", "Bearer " & token("access_token").ToString())
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Contains("USER: admin", resp.Content.ReadAsStringAsync().Result)
        Using conn As New SQLiteConnection(mStrSQLiteConnString)
            ' The check is "more than zero", not "one", because other tests in the class may also
            ' have logged admin calls to /testget in the same store.
            Using cmd As New SQLiteCommand("SELECT count(*) FROM validations WHERE username = 'admin' AND status = 202 AND requestUri = '/testget'", conn)
                conn.Open()
                Assert.True(CInt(cmd.ExecuteScalar()) > 0)
            End Using
        End Using
        ' The log path is written with forward slashes and converted to the platform separator,
        ' then appended to mPathWEBAPI.
        Assert.Contains("/testget -- 202", File.ReadAllText(mPathWEBAPI & "Logs/WebApi_Activity.log".Replace("/", Path.DirectorySeparatorChar)))
    End Sub

    <Fact>
    Public Sub Authenticate_BadPassword_Is401()
        Dim resp = PostToken("authenticate", "{""username"":""admin"",""password"":""wrong""}")
        Assert.Equal(HttpStatusCode.Unauthorized, resp.StatusCode)
        Assert.Contains("invalid_grant", resp.Content.ReadAsStringAsync().Result)
    End Sub

    ' gettoken with grant refresh_token: a new token; the used refresh token is retired.
    <Fact>
    Public Sub GetToken_RefreshToken_GivesNewTokenOnce()
        Dim refresh As String = TokenOf("admin")("refresh_token").ToString()
        Dim body As String = "{""grant_type"":""refresh_token"",""refresh_token"":""" & refresh & """}"
        Dim resp = PostToken("gettoken", body)
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Equal("admin", JObject.Parse(resp.Content.ReadAsStringAsync().Result)("username").ToString())
        ' Posting the same body again must fail with 401 because the first exchange retired that
        ' refresh token; reordering these calls would turn the test into a check of something
        ' else.
        Assert.Equal(HttpStatusCode.Unauthorized, PostToken("gettoken", body).StatusCode)
    End Sub

    <Fact>
    Public Sub Testget_NoToken_Is401()
        Assert.Equal(HttpStatusCode.Unauthorized, GetWith("testget", Nothing, Nothing).StatusCode)
    End Sub

    ' reports asks for admins or reports: a read-only user's token is refused with 403.
    <Fact>
    Public Sub Reports_TokenLackingRole_Is403()
        Dim resp = GetWith("reports", "Authorization", "Bearer " & TokenOf("lector")("access_token").ToString())
        Assert.Equal(HttpStatusCode.Forbidden, resp.StatusCode)
    End Sub

    <Fact>
    Public Sub V2Route_V1Token_Is401()
        ' The v1 token from authenticate is refused on the v2 route, and the answer names the
        ' audience as the reason.
        Dim resp = GetWith("v2/tax", "Authorization", "Bearer " & TokenOf("admin")("access_token").ToString())
        Assert.Equal(HttpStatusCode.Unauthorized, resp.StatusCode)
        Assert.Contains("audience", resp.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub Testget_XApiKey_PassesOnlyWithTheKey()
        Assert.Equal(HttpStatusCode.OK, GetWith("testget", "X-Api-Key", ServiceFixture.ApiKey).StatusCode)
        ' Only the exact key written by the fixture passes; any other value gets 401, the same as
        ' sending no credential.
        Assert.Equal(HttpStatusCode.Unauthorized, GetWith("testget", "X-Api-Key", "nope").StatusCode)
    End Sub

    <Theory>
    <InlineData("captura_compras")>
    <InlineData("captura_tickets")>
    Public Sub Captura_EchoesTheApiKey(route As String)
        ' The key is carried in the route itself (route/X-API-KEY/k123), not in a header, with a
        ' JSON string as the body.
        Dim resp = client.PostAsync(route & "/X-API-KEY/k123", New StringContent("""x""", Encoding.UTF8, "application/json")).Result
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Contains("API-KEY: k123", resp.Content.ReadAsStringAsync().Result)
    End Sub

    ' FrmMain: Start listens on the port in its box, Stop closes it.
    <Fact>
    Public Sub FrmMain_StartThenStop()
        Using frm As New FrmMain
            frm.Show()
            ' Port 9311 differs from the fixture's 9310, so the form's listener and the fixture's
            ' host can run at the same time.
            frm.TxbPort.Text = "9311"
            frm.BtnStartWebSvc.PerformClick()
            Dim probe As New HttpClient With {.Timeout = TimeSpan.FromSeconds(10)}
            ' A 401 without a token shows the full pipeline answered on the new port, not just an
            ' open socket.
            Assert.Equal(HttpStatusCode.Unauthorized, probe.GetAsync("http://127.0.0.1:9311/testget").Result.StatusCode)
            frm.BtnStopWebSvc.PerformClick()
            ' After Stop the connection fails. Result wraps the failure in an AggregateException,
            ' so ThrowsAny accepts it whatever the inner type is.
            Assert.ThrowsAny(Of Exception)(Function() probe.GetAsync("http://127.0.0.1:9311/testget").Result)
        End Using
    End Sub
End Class
