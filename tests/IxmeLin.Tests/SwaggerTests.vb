Imports System.Data.SQLite
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Microsoft.Owin.Hosting
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports IxmeLin
Imports IxmeLin.WebApi_VarsSubsFunc

' Every fixture recreates the one users store and JWT parameters file the service reads: one
' test class at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The service of ServiceFixture (swagger auth off, the store's default settings) and a second
''' one started after the store's params turn swagger auth on and the models section on, with their
''' own title, version and contact, and the swagger table holds a user.
''' </summary>
Public Class SwaggerFixture
    Implements IDisposable

    Public Const AuthUrl As String = "http://127.0.0.1:9312"
    Public ReadOnly Service As New ServiceFixture
    Public ReadOnly AuthHost As IDisposable

    ''' <summary>
    ''' The Service field initializer runs before this body, so the first host has already started
    ''' with swagger auth off; the params row and swagger user are written only then, and the second
    ''' host starts after them so it reads the changed settings.
    ''' </summary>
    Public Sub New()
        Using conn As New SQLiteConnection(mStrSQLiteConnString)
            Using cmd As New SQLiteCommand("UPDATE params SET swagAuth = 1, swagModel = 1, SwaggerApiVersion = 'v2', SwaggerTitle = 'Back end PDV',
                SwaggerContactName = 'Soporte', SwaggerContactEmail = 'soporte@example.com' WHERE id = 1;
                INSERT INTO swagger (username, password, status, lastaccess) VALUES ('docs', @pw, 1, '2000-01-01 00:00:00');", conn)
                ' The swagger table stores the SHA256 hash that SimpleHash computes with no salt
                ' given; the tests send the plain "docs:secret2" as Basic credentials and expect
                ' it to match this stored value.
                cmd.Parameters.AddWithValue("@pw", SimpleHash.ComputeHash("secret2", "SHA256", Nothing))
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
        AuthHost = WebApp.Start(Of Startup)(AuthUrl)
    End Sub

    ''' <summary>
    ''' Both hosts are stopped: the second host first, then the ServiceFixture it was created
    ''' alongside.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AuthHost.Dispose()
        Service.Dispose()
    End Sub
End Class

Public Class SwaggerTests
    Implements IClassFixture(Of SwaggerFixture)

    ''' <summary>
    ''' Redirects are not followed, so Root_RedirectsToSwaggerUi can see the 302 status and its
    ''' Location header itself.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})

    ''' <summary>
    ''' A non-Nothing credentials string such as "docs:secret2" is UTF-8 encoded and base64'd into a
    ''' Basic Authorization header; Nothing sends the request with no header. The call blocks on
    ''' Result.
    ''' </summary>
    Private Function GetAs(url As String, credentials As String) As HttpResponseMessage
        Dim req As New HttpRequestMessage(HttpMethod.Get, url)
        If credentials IsNot Nothing Then req.Headers.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(credentials)))
        Return client.SendAsync(req).Result
    End Function

    ''' <summary>
    ''' The fixture seeds lastaccess with a year-2000 time, so any access recorded while a test runs
    ''' compares later than the value read before it.
    ''' </summary>
    Private Function LastAccess() As Date
        Using conn As New SQLiteConnection(mStrSQLiteConnString)
            Using cmd As New SQLiteCommand("SELECT lastaccess FROM swagger WHERE username = 'docs'", conn)
                conn.Open()
                Return CDate(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    <Fact>
    Public Sub Root_RedirectsToSwaggerUi()
        Dim resp = GetAs(ServiceFixture.BaseUrl & "/", Nothing)
        Assert.Equal(HttpStatusCode.Found, resp.StatusCode)
        ' Location may be relative, so it is resolved against BaseUrl before being compared with
        ' the full UI address.
        Dim target As New Uri(New Uri(ServiceFixture.BaseUrl), resp.Headers.Location)
        Assert.Equal(ServiceFixture.BaseUrl & "/swagger/ui/index", target.ToString())
        Assert.Equal(HttpStatusCode.OK, GetAs(target.ToString(), Nothing).StatusCode)
    End Sub

    ' The docs carry the store's title, version and contact, the token URL, and each route with
    ' the codes its controller's SwaggerResponse attributes name; hidden actions stay out.
    <Fact>
    Public Sub Docs_ListRoutesWithSwaggerResponseCodes()
        Dim doc As JObject = JObject.Parse(GetAs(SwaggerFixture.AuthUrl & "/swagger/docs/v2", "docs:secret2").Content.ReadAsStringAsync().Result)
        Assert.Equal("Back end PDV", doc("info")("title").ToString())
        Assert.Equal("v2", doc("info")("version").ToString())
        Assert.Equal("Soporte", doc("info")("contact")("name").ToString())
        Assert.Equal("/authenticate", doc("securityDefinitions")("oauth2")("tokenUrl").ToString())
        Dim responses = CType(doc("paths")("/testget")("get")("responses"), JObject)
        ' The array comparison is ordered, so the response codes must appear in the docs in
        ' exactly this order.
        Assert.Equal({"200", "400", "401", "403", "500"}, responses.Properties().Select(Function(p) p.Name).ToArray())
        Assert.NotNull(doc("paths")("/captura_tickets/X-API-KEY/{apikey}")("post"))
        ' The root redirect action is kept out of the docs, so no "/" path is listed.
        Assert.Null(doc("paths")("/"))
    End Sub

    <Fact>
    Public Sub SwaggerAuthOn_NoOrWrongCredentials_Is401()
        Dim resp = GetAs(SwaggerFixture.AuthUrl & "/swagger/ui/index", Nothing)
        Assert.Equal(HttpStatusCode.Unauthorized, resp.StatusCode)
        Assert.Equal("Basic", resp.Headers.WwwAuthenticate.First().Scheme)
        ' A known user with the wrong password is refused just like a request with no header.
        Assert.Equal(HttpStatusCode.Unauthorized, GetAs(SwaggerFixture.AuthUrl & "/swagger/ui/index", "docs:wrong").StatusCode)
        ' admin:secret1 is not a row of the swagger table, so the docs refuse it.
        Assert.Equal(HttpStatusCode.Unauthorized, GetAs(SwaggerFixture.AuthUrl & "/swagger/docs/v2", "admin:secret1").StatusCode)
    End Sub

    <Fact>
    Public Sub SwaggerAuthOn_SwaggerUser_GetsPageAndLastAccess()
        ' The time is read before the request so that the comparison at the end shows the
        ' successful sign-in updated lastaccess.
        Dim before As Date = LastAccess()
        Dim resp = GetAs(SwaggerFixture.AuthUrl & "/swagger/ui/index", "docs:secret2")
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Contains("/testget", resp.Content.ReadAsStringAsync().Result)
        Assert.Contains("<h2>Models</h2>", resp.Content.ReadAsStringAsync().Result)
        Assert.True(LastAccess() > before)
    End Sub

    <Fact>
    Public Sub SwaggerAuthOff_PageOpensFreely()
        ' The ServiceFixture host keeps the default settings, with auth and the models section
        ' off, so no credentials are sent and no Models heading is expected.
        Dim resp = GetAs(ServiceFixture.BaseUrl & "/swagger/ui/index", Nothing)
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Contains("/testget", resp.Content.ReadAsStringAsync().Result)
        Assert.DoesNotContain("<h2>Models</h2>", resp.Content.ReadAsStringAsync().Result)
    End Sub
End Class
