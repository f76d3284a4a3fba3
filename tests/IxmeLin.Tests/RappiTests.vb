Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The Rappi API stand-in on a free port, with the client of store 900 (seed/rappi.sql).
''' </summary>
Public Class RappiStandIn
    Implements IDisposable

    ''' <summary>
    ''' Port is found by binding a loopback listener to port 0, reading the port the OS picked, then
    ''' stopping the listener so the child process can bind that same port.
    ''' </summary>
    Public ReadOnly Port As Integer
    Public ReadOnly Url As String
    Public ReadOnly Http As New HttpClient With {.Timeout = TimeSpan.FromSeconds(60)}
    ''' <summary>
    ''' xUnit builds a new RappiTests per test but one fixture per class, so this flag on the
    ''' fixture lets the constructor's database update and webhook registration run once for the
    ''' whole class.
    ''' </summary>
    Public WebhookReady As Boolean
    ''' <summary>
    ''' The Rappi process started below; Dispose kills it.
    ''' </summary>
    Private ReadOnly proc As Process

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Url = "http://127.0.0.1:" & Port
        ' The stub project sits five directory levels above the test binaries, under stubs/rappi;
        ' it is built first so that the dll started next exists and is current.
        Dim dir = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "rappi"))
        ' WaitForExit blocks until dotnet build finishes, so the launch below does not start
        ' before the build ends.
        Using b = Process.Start(New ProcessStartInfo("dotnet", $"build ""{dir}"" -nologo -v q") With {.UseShellExecute = False})
            b.WaitForExit()
        End Using
        ' The port and the client id:secret pair given here are the ones the RappiTests
        ' constructor later uses for its token request.
        proc = Process.Start(New ProcessStartInfo("dotnet", $"""{Path.Combine(dir, "bin", "Debug", "net10.0", "rappi.dll")}"" --port {Port} --client cli-900:secret-900") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' Both redirected streams are read asynchronously so the child's console output keeps
        ' draining while it runs.
        proc.BeginOutputReadLine() : proc.BeginErrorReadLine()
        ' Polls by opening a TCP connection every 250 ms until one succeeds; once 180 seconds have
        ' passed, the SocketException is rethrown and the fixture fails, failing every test in the
        ' class.
        Dim until = Date.Now.AddSeconds(180)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Exit Do
                End Using
            Catch ex As SocketException
                If Date.Now > until Then Throw
                Thread.Sleep(250)
            End Try
        Loop
    End Sub

    ''' <summary>The stand-in's state of an order (GET /stub/orders).</summary>
    Public Function StubOrder(orderId As String) As JToken
        ' Downloads the stub's whole order list on each call and returns the first entry whose
        ' order_id text equals orderId, or Nothing if none does.
        Return JArray.Parse(Http.GetStringAsync(Url & "/stub/orders").Result).FirstOrDefault(Function(o) o("order_id").ToString() = orderId)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Exceptions from the check or the kill are swallowed so disposal does not throw.
            If Not proc.HasExited Then proc.Kill()
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' Rappi routes over HTTP through Startup: BDDel on the SQL Server stand-in (seed/rappi.sql) with
''' its Demo domain and Development sign-in naming the Rappi stand-in, and store 900's NEW_ORDER
''' webhook registered there (as the Rappi menus tool does) pointing at the service.
''' </summary>
<Collection("Sql")>
Public Class RappiTests
    Implements IClassFixture(Of RappiStandIn)

    Private ReadOnly s As SqlFixture
    Private ReadOnly r As RappiStandIn

    Public Sub New(fixture As SqlFixture, rappi As RappiStandIn)
        s = fixture
        r = rappi
        ' Later test instances return here because the flag lives on the shared fixture.
        If r.WebhookReady Then Return
        ' Points the Demo Rappi domain and the Development auth URL in BDDel at this run's port,
        ' so the service's calls to Rappi reach the stub process.
        s.Scalar("BDDel", $"UPDATE rappiDomains SET domainURL = '{r.Url}' WHERE country = 'Demo'; UPDATE rappiAuthDomains SET authURL = '{r.Url}/oauth/token' WHERE authType = 'Development';")
        ' Client-credentials grant with the same id and secret passed to the stub on its command
        ' line.
        Dim tokenResp = r.Http.PostAsync(r.Url & "/oauth/token", New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"grant_type", "client_credentials"}, {"client_id", "cli-900"}, {"client_secret", "secret-900"}, {"audience", "rappi"}})).Result
        Dim token = JObject.Parse(tokenResp.Content.ReadAsStringAsync().Result)("access_token").ToString()
        ' Registers the service's new-order URL for store 900 with the stub, the way the Rappi
        ' webhook API registration is done.
        Dim req As New HttpRequestMessage(HttpMethod.Post, r.Url & "/api/v2/restaurants-integrations-public-api/webhook") With {
            .Content = New StringContent($"{{""event"":""NEW_ORDER"",""data"":[{{""stores"":[""900""],""url"":""{s.BaseUrl}/rappi/webhook/new-order""}}]}}", Encoding.UTF8, "application/json")}
        req.Headers.Add("x-authorization", "bearer " & token)
        ' The stub answers with the secret it signs deliveries with; storing it in
        ' rappiStoresWebhooks lets the service check the Rappi-Signature of each delivery.
        Dim secret = JObject.Parse(r.Http.SendAsync(req).Result.Content.ReadAsStringAsync().Result)("secret").ToString()
        s.Scalar("BDDel", $"INSERT INTO rappiStoresWebhooks (storeId, eventId, eventIdName, url, secretKey, state) VALUES (900, 0, 'NEW_ORDER', '{s.BaseUrl}/rappi/webhook/new-order', '{secret}', 'ENABLE')")
        ' Set only after every step above succeeded, so an exception leaves it False and the next
        ' test's constructor retries the whole set-up.
        r.WebhookReady = True
    End Sub

    Private Shared Function OrderJson(orderId As String) As String
        ' The totals agree with each other: 25.50 + 89.90 = 115.40 in products, plus 20.00
        ' shipping gives 135.40 total_order; store 900 matches the registered webhook.
        Return "{""order_detail"":{""order_id"":""" & orderId & """,""cooking_time"":10,""created_at"":""2024-05-01T12:00:00.000Z"",""delivery_method"":""delivery"",
""totals"":{""total_products_with_discount"":115.40,""total_products_without_discount"":115.40,""total_order"":135.40,""charges"":{""shipping"":20.00,""service_fee"":0},""other_totals"":{""tip"":0,""total_rappi_pay"":0,""total_rappi_credits"":0}},
""items"":[{""sku"":""10001"",""id"":""1"",""name"":""REFRESCO COLA"",""type"":""PRODUCT"",""comments"":"""",""unit_price_with_discount"":25.50,""unit_price_without_discount"":25.50,""percentage_discount"":0,""quantity"":1,""subitems"":[]},
{""sku"":""20001"",""id"":""2"",""name"":""HAMBURGUESA"",""type"":""PRODUCT"",""comments"":""sin cebolla"",""unit_price_with_discount"":89.90,""unit_price_without_discount"":89.90,""percentage_discount"":0,""quantity"":1,""subitems"":[]}]},
""customer"":{""first_name"":""Ana"",""last_name"":""Lopez"",""phone_number"":""5550001111"",""document_number"":"""",""user_type"":""USER""},
""store"":{""internal_id"":""900"",""external_id"":""900"",""name"":""Tienda Centro""}}"
    End Function

    ''' <summary>Rappi's side: the stand-in delivers the order to the store's signed NEW_ORDER webhook.</summary>
    Private Sub Deliver(orderId As String)
        ' The asserts require that the stub actually forwarded the order, got HTTP 200 back and
        ' read a body whose status is OK.
        Dim resp = r.Http.PostAsync(r.Url & "/stub/orders", New StringContent(OrderJson(orderId), Encoding.UTF8, "application/json")).Result
        Dim rs = JObject.Parse(resp.Content.ReadAsStringAsync().Result)
        Assert.True(rs("delivered").Value(Of Boolean), rs.ToString())
        Assert.True(rs("webhook_status").Value(Of Integer) = 200, rs.ToString())
        ' webhook_response holds the service's reply body as a string, hence the second parse.
        Assert.Equal("OK", JObject.Parse(rs("webhook_response").ToString())("status").ToString())
    End Sub

    Private Function Send(method As HttpMethod, route As String, Optional json As String = Nothing) As (code As HttpStatusCode, text As String)
        ' Goes through the SQL fixture's client with its token and returns status and body
        ' together, so the asserts can print the body when they fail.
        Dim resp = s.Send(method, route, s.Token(), json)
        Return (resp.StatusCode, resp.Content.ReadAsStringAsync().Result)
    End Function

    ' new-order webhook: stored with status 0 and listed under rappi/orders?status=0 with its two items.
    <Fact>
    Public Sub NewOrderWebhook_IsStoredAndListedWaiting()
        ' Each test uses its own order id so that orders stored by other tests in the same
        ' database do not interfere.
        Deliver("7001")
        Dim rs = Send(HttpMethod.Get, "rappi/orders?status=0")
        Assert.True(rs.code = HttpStatusCode.OK, rs.text)
        ' First throws if 7001 is missing from the list, which fails the test.
        Dim o = JArray.Parse(rs.text).Children().First(Function(x) x("orderId").ToString() = "7001")
        Assert.Equal("900", o("storeId").ToString())
        Assert.Equal(0, o("status").Value(Of Integer))
        ' 135.4 is total_order from OrderJson, not the product subtotal of 115.40.
        Assert.Equal(135.4D, o("total").Value(Of Decimal))
        Assert.Equal("Ana Lopez", o("clientName").ToString())
        Assert.Equal(2, o("orderData")("order_detail")("items").Count())
        ' Index 1 is the second item in OrderJson, the only one with a comment, so this also
        ' checks that item order is kept.
        Assert.Equal("sin cebolla", o("orderData")("order_detail")("items")(1)("comments").ToString())
    End Sub

    ' GET one order: found under its own status, not under another.
    <Fact>
    Public Sub GetOrder_AnswersTheOrderUnderItsStatus()
        Deliver("7002")
        Dim rs = Send(HttpMethod.Get, "rappi/orders/7002?status=0")
        Assert.True(rs.code = HttpStatusCode.OK, rs.text)
        Assert.Equal("7002", JObject.Parse(rs.text)("orderId").ToString())
        ' 1 is not this order's stored status, so the same id answers 404.
        Assert.Equal(HttpStatusCode.NotFound, Send(HttpMethod.Get, "rappi/orders/7002?status=1").code)
    End Sub

    ' PUT accepted with a cooking time: Rappi takes the order, the stored status changes; Rappi's
    ' refusal of a second take leaves it as it is.
    <Fact>
    Public Sub PutAccepted_TakesTheOrderAtRappi()
        Deliver("7003")
        ' status=1 with cookingTime takes the order at Rappi, and the service answers 202
        ' Accepted.
        Dim rs = Send(HttpMethod.Put, "rappi/orders/7003?status=1&cookingTime=15")
        Assert.True(rs.code = HttpStatusCode.Accepted, rs.text)
        ' The stub's own record shows that the take and the cooking time reached Rappi; the two
        ' queries below show the local row changed as well.
        Dim stub = r.StubOrder("7003")
        Assert.Equal("TAKEN", stub("state").ToString())
        Assert.Equal(15, stub("cooking_time").Value(Of Integer))
        Assert.Equal(1, CInt(s.Scalar("BDDel", "SELECT status FROM orders WHERE orderid = '7003'")))
        Assert.Equal(15, CInt(s.Scalar("BDDel", "SELECT cookingTime FROM orders WHERE orderid = '7003'")))

        ' Status 86 with a reason, sent after the take: the stub refuses, the service answers 406,
        ' and the stored status stays 1.
        Dim again = Send(HttpMethod.Put, "rappi/orders/7003?status=86&cookingTime=0&reason=ITEM_OUT_OF_STOCK")
        Assert.Equal(HttpStatusCode.NotAcceptable, again.code)
        Assert.Equal(1, CInt(s.Scalar("BDDel", "SELECT status FROM orders WHERE orderid = '7003'")))
    End Sub

    ' A new-order webhook whose signature does not match the webhook's secret is not stored.
    <Fact>
    Public Sub NewOrderWebhook_WithWrongSignature_IsNotStored()
        ' Posted straight to the service rather than through the stub, so the signature header is
        ' the hand-written one below and not one signed with the stored secret.
        Dim req As New HttpRequestMessage(HttpMethod.Post, "rappi/webhook/new-order") With {
            .Content = New StringContent(OrderJson("7004"), Encoding.UTF8, "application/json")}
        req.Headers.TryAddWithoutValidation("Rappi-Signature", "t=1714564800000,sign=00ff")
        Dim resp = s.Client.SendAsync(req).Result
        ' The service answers 404 with status ERROR, and the count query shows that no order row
        ' was written.
        Assert.Equal(HttpStatusCode.NotFound, resp.StatusCode)
        Assert.Equal("ERROR", JObject.Parse(resp.Content.ReadAsStringAsync().Result)("status").ToString())
        Assert.Equal(0, CInt(s.Scalar("BDDel", "SELECT COUNT(*) FROM orders WHERE orderid = '7004'")))
    End Sub

    ' An event webhook is logged and answered OK when signed; without the signature header, 500.
    <Fact>
    Public Sub EventWebhook_IsLoggedAndAnswered()
        ' The same non-matching signature header that new-order rejects is answered OK on this
        ' route.
        Dim req As New HttpRequestMessage(HttpMethod.Post, "rappi/webhook/order-event-cancel") With {
            .Content = New StringContent("{""event"":""canceled_by_user"",""order_id"":""7005""}", Encoding.UTF8, "application/json")}
        req.Headers.TryAddWithoutValidation("Rappi-Signature", "t=1714564800000,sign=00ff")
        Dim resp = s.Client.SendAsync(req).Result
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Equal("OK", JObject.Parse(resp.Content.ReadAsStringAsync().Result)("status").ToString())
        ' The log path is built from the service's own mPathWEBAPI variable and read after the
        ' request has returned.
        Dim log = Path.GetFullPath(Global.IxmeLin.WebApi_VarsSubsFunc.mPathWEBAPI & "Logs/WebApi_Activity.log")
        Assert.Contains("User: rappi_webhook -- REQUEST POST webhook/order-event-cancel/", File.ReadAllText(log))

        Dim unsigned = s.Client.PostAsync("rappi/webhook/order-event-cancel", New StringContent("{}", Encoding.UTF8, "application/json")).Result
        Assert.Equal(HttpStatusCode.InternalServerError, unsigned.StatusCode)
    End Sub

    ' A status outside 0-5 and 86 is refused.
    <Fact>
    Public Sub BadStatus_Is400()
        ' The PUT uses 7001, which may or may not be stored yet depending on test order, so the
        ' 400 must come from the status value alone.
        Assert.Equal(HttpStatusCode.BadRequest, Send(HttpMethod.Get, "rappi/orders?status=7").code)
        Assert.Equal(HttpStatusCode.BadRequest, Send(HttpMethod.Put, "rappi/orders/7001?status=9&cookingTime=10").code)
    End Sub

    ' A till's Rappi settings are saved (rappiTerminals) and read back.
    <Fact>
    Public Sub Terminal_IsSavedAndReadBack()
        ' Saves and then reads back the same terminal id; T99 is never saved, so reading it
        ' answers 404.
        Dim rs = Send(HttpMethod.Post, "rappi/terminal/T01", "{""terminal"":""T01"",""ipaddr"":""127.0.0.1"",""storeid"":""900"",""status"":1}")
        Assert.True(rs.code = HttpStatusCode.OK, rs.text)
        Dim t = Send(HttpMethod.Get, "rappi/terminal/T01")
        Assert.True(t.code = HttpStatusCode.OK, t.text)
        Dim o = JObject.Parse(t.text)
        Assert.Equal("127.0.0.1", o("ipaddr").ToString())
        Assert.Equal("900", o("storeid").ToString())
        Assert.Equal(1, o("status").Value(Of Integer))
        Assert.Equal(HttpStatusCode.NotFound, Send(HttpMethod.Get, "rappi/terminal/T99").code)
    End Sub

    ' The stores registered for Rappi.
    <Fact>
    Public Sub Stores_ListsTheRegisteredStores()
        Dim rs = Send(HttpMethod.Get, "rappi/stores")
        Assert.True(rs.code = HttpStatusCode.OK, rs.text)
        ' Store 900 comes from the seed data; First fails the test if it is absent.
        Dim st = JArray.Parse(rs.text).Children().First(Function(x) x("storeId").Value(Of Integer) = 900)
        Assert.Equal("Tienda Centro", st("storeName").ToString())
    End Sub
End Class
