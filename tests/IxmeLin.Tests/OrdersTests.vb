Imports System.Data.SQLite
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The order routes (ordenar, v2/order, cuenta/{accountid}/ordenar) over HTTP through Startup,
''' against the SQL Server stand-in with the rows of seed/catalogues.sql and seed/orders.sql, and
''' the order's rules as the tables show them.
''' </summary>
<Collection("Sql")>
Public Class OrdersTests

    ''' <summary>
    ''' Handed in by xUnit through the constructor. Used for HTTP calls, tokens and scalar queries
    ''' against BDPdv.
    ''' </summary>
    Private ReadOnly s As SqlFixture

    Public Sub New(fixture As SqlFixture)
        s = fixture
    End Sub

    ''' <summary>
    ''' Runs one statement on BDPdv and returns its scalar. It is also used for UPDATEs, where the
    ''' result is ignored.
    ''' </summary>
    Private Function Pdv(sql As String) As Object
        Return s.Scalar("BDPdv", sql)
    End Function

    ''' <summary>
    ''' Opens a fresh connection to the API's SQLite database for each statement. It reads
    ''' ordersRequest and WebAPI_Pdv_Prm, and also runs the settings UPDATEs.
    ''' </summary>
    Private Function Sqlite(sql As String) As Object
        Using conn As New SQLiteConnection(CalraRen.Vars.mStrSQLiteDataDBConnString)
            Using cmd As New SQLiteCommand(sql, conn)
                conn.Open()
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' One order line. The caller supplies subTotal and iva, which are not computed from quantity
    ''' and unit price. The tax table is always "1".
    ''' </summary>
    Private Shared Function Plu(cve As String, cantidad As Decimal, unitario As Decimal, subTotal As Decimal, iva As Decimal) As JObject
        Return New JObject From {{"plu", cve}, {"cantidad", cantidad}, {"unitario", unitario}, {"subTotal", subTotal}, {"iva", iva}, {"tablaIva", "1"}}
    End Function

    Private Shared Function Pago(plu As String, unitario As Decimal) As JObject
        Return New JObject From {{"plu", plu}, {"unitario", unitario}}
    End Function

    ''' <summary>
    ''' Builds the order body. The header subtotal and iva are the sums of the lines, so 51 + 89.9
    ''' gives 140.9 and 8.16 + 14.38 gives 22.54. The client key is "C" plus the last four
    ''' characters of the note, so "WEB-9301" gives "C9301". A note shorter than four characters
    ''' throws in Substring.
    ''' </summary>
    Private Shared Function Nota(nt As String, tipoVenta As Integer, plus As JObject(), pagos As JObject(), Optional cambio As Decimal = 0, Optional mesero As String = "9301") As String
        Dim subtotal = plus.Sum(Function(p) p("subTotal").Value(Of Decimal))
        Dim iva = plus.Sum(Function(p) p("iva").Value(Of Decimal))
        Return New JObject From {{"nota", nt}, {"mesero", mesero}, {"cajero", "9302"}, {"subtotal", subtotal}, {"iva", iva},
            {"creditos", 0}, {"cambio", cambio}, {"tipoVenta", tipoVenta}, {"staAbierto", "0"}, {"folioPaypal", "PP-" & nt},
            {"plus", New JArray(plus)}, {"pagos", New JArray(pagos)},
            {"cliente", New JArray(New JObject From {{"clave", "C" & nt.Substring(nt.Length - 4)}, {"nombre", "CLIENTE " & nt}, {"tel", "5550001"}})}}.ToString()
    End Function

    ''' <summary>Posts to ordenar with the admin's token; asserts the HTTP status.</summary>
    Private Function Ordenar(json As String, status As HttpStatusCode) As JObject
        ' Always posts with s.Token(). The body is parsed whatever the status, so a non-JSON
        ' answer fails at JObject.Parse.
        Dim resp = s.Send(HttpMethod.Post, "ordenar", s.Token(), json)
        Dim text = resp.Content.ReadAsStringAsync().Result
        Assert.True(resp.StatusCode = status, "ordenar: " & CInt(resp.StatusCode) & " " & text)
        Return JObject.Parse(text)
    End Function

    ''' <summary>The account of a folio as answered (sp_FolioCta's number; the account pads it to six digits).</summary>
    Private Function Ptr(folio As String) As Integer
        ' Pads the folio to six digits, so "42" is looked up as "000042", and returns that
        ' account's PdvCta_Con key.
        Return CInt(Pdv("SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Cta = '" & folio.PadLeft(6, "0"c) & "'"))
    End Function

    ' Two products and a cash payment with change: the account, its lines, the payment, the
    ' kitchen ticket (folio from sp_FolioCmd), the client and the web order's record.
    <Fact>
    Public Sub Ordenar_TwoProductsWithPayment_LandsWithItsTotals()
        ' Read before posting, so the kitchen ticket's key can be predicted as this value plus
        ' one.
        Dim folCmd = CInt(Pdv("SELECT PdvPrm_FolCmd FROM PdvPrm WHERE PdvPrm_Cve = '0001'"))
        ' The change of 36.56 is 200 - (140.9 + 22.54).
        Dim res = Ordenar(Nota("WEB-9301", 2, {Plu("10001", 2, 25.5D, 51D, 8.16D), Plu("20001", 1, 89.9D, 89.9D, 14.38D)}, {Pago("91093", 200D)}, 36.56D), HttpStatusCode.OK)
        Assert.Equal("200", res("status").ToString())
        Assert.Equal("WEB-9301", res("nota").ToString())
        Dim folio = res("folio").ToString()
        Assert.Matches("^\d+$", folio)
        Dim id = Ptr(folio)
        ' A reusable FROM/WHERE fragment for the new account.
        Dim cta = "FROM PdvCta WHERE PdvCta_Con = " & id

        Assert.Equal(140.9D, CDec(Pdv("SELECT PdvCta_Sub " & cta)))
        Assert.Equal(22.54D, CDec(Pdv("SELECT PdvCta_Iva " & cta)))
        Assert.Equal(36.56D, CDec(Pdv("SELECT PdvCta_Cam " & cta)))
        ' Payment PLU 91093 lands in PdvCta_91. Elsewhere 92093 lands in PdvCta_92.
        Assert.Equal(200D, CDec(Pdv("SELECT PdvCta_91 " & cta)))
        ' Compared to four decimals. The gross 163.44 divided by 1.16 is 140.8966, and the rest,
        ' 22.5434, is the tax. The order's own 140.9/22.54 stay in PdvCta_Sub and PdvCta_Iva.
        Assert.Equal(140.8966D, CDec(Pdv("SELECT PdvCta_SubCalc " & cta)), 4)
        Assert.Equal(22.5434D, CDec(Pdv("SELECT PdvCta_IvaCalc " & cta)), 4)
        ' The waiter goes into PdvCta_Abr and the client key into PdvCta_Cli. PdvCta_Cla is "5"
        ' for this order.
        Assert.Equal("9301", Pdv("SELECT PdvCta_Abr " & cta).ToString().Trim())
        Assert.Equal("5", Pdv("SELECT PdvCta_Cla " & cta).ToString().Trim())
        Assert.Equal("C9301", Pdv("SELECT PdvCta_Cli " & cta).ToString().Trim())
        ' Sale type: the order's type in the account, the configured one in the kitchen ticket.
        Assert.Equal(2, CInt(Pdv("SELECT PdvCta_Tip " & cta)))
        Assert.Equal("2", Pdv("SELECT PdvCta_TipVxt " & cta).ToString().Trim())

        Assert.Equal(2, CInt(Pdv("SELECT COUNT(*) FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
        Assert.Equal(51D, CDec(Pdv("SELECT PdvCdx_Sub FROM PdvCdx WHERE PdvCdx_Plu = '10001' AND PdvCdx_Ptr = " & id)))
        Assert.Equal(2D, CDec(Pdv("SELECT PdvCdx_Can FROM PdvCdx WHERE PdvCdx_Plu = '10001' AND PdvCdx_Ptr = " & id)))
        Assert.Equal("REFRESCO DE COLA 355 ML", Pdv("SELECT PdvCdx_NomL FROM PdvCdx WHERE PdvCdx_Plu = '10001' AND PdvCdx_Ptr = " & id).ToString().Trim())

        Assert.Equal(1, CInt(Pdv("SELECT COUNT(*) FROM PdvPag WHERE PdvPag_Ptr = " & id)))
        Assert.Equal(200D, CDec(Pdv("SELECT PdvPag_Imp FROM PdvPag WHERE PdvPag_Ptr = " & id)))
        Assert.Equal("9302", Pdv("SELECT PdvPag_Ord FROM PdvPag WHERE PdvPag_Ptr = " & id).ToString().Trim())
        Assert.Equal("91093", Pdv("SELECT PdvPag_Plu FROM PdvPag WHERE PdvPag_Ptr = " & id).ToString().Trim())
        ' PdvPag_Ext is compared as text formatted "N2" with the test's culture. The cashier 9302
        ' lands in PdvPag_Ord.
        Assert.Equal((-200D).ToString("N2"), Pdv("SELECT PdvPag_Ext FROM PdvPag WHERE PdvPag_Ptr = " & id).ToString().Trim())

        ' Assumes no other order takes a kitchen folio between the read at the top and this check.
        Dim cve = folCmd + 1
        Assert.Equal(cve, CInt(Pdv("SELECT PdvPrm_FolCmd FROM PdvPrm WHERE PdvPrm_Cve = '0001'")))
        ' The kitchen ticket points at the account by its padded six-digit number.
        Assert.Equal(folio.PadLeft(6, "0"c), Pdv("SELECT PdvCtaTab_Cta FROM PdvCtaTab WHERE PdvCtaTab_Cve = " & cve).ToString().Trim())
        Assert.Equal("2", Pdv("SELECT PdvCtaTab_Tip FROM PdvCtaTab WHERE PdvCtaTab_Cve = " & cve).ToString().Trim())
        ' The ticket's sale type comes from the SQLite settings, not from the order.
        Assert.Equal(Sqlite("SELECT tipoVta FROM WebAPI_Pdv_Prm WHERE suc = 0").ToString(), Pdv("SELECT PdvCtaTab_Vta FROM PdvCtaTab WHERE PdvCtaTab_Cve = " & cve).ToString().Trim())
        Assert.Equal(2, CInt(Pdv("SELECT COUNT(*) FROM PdvCdxTab WHERE PdvCdxTab_Cve = " & cve)))
        ' The ticket line keeps its quantity as text.
        Assert.Equal("2", Pdv("SELECT PdvCdxTab_Can FROM PdvCdxTab WHERE PdvCdxTab_Plu = '10001' AND PdvCdxTab_Cve = " & cve).ToString().Trim())

        Assert.Equal("CLIENTE WEB-9301", Pdv("SELECT PdvCli_Nom FROM PdvCli WHERE PdvCli_Cve = 'C9301'").ToString().Trim())
        ' The web order's record is keyed by the note and keeps the folio answered and status 200.
        Assert.Equal(folio, Sqlite("SELECT pdvCta FROM ordersRequest WHERE webOrder = 'WEB-9301'").ToString())
        Assert.Equal("200", Sqlite("SELECT status FROM ordersRequest WHERE webOrder = 'WEB-9301'").ToString())
    End Sub

    ' Prices with IVA included (subtotal 116, iva 0) or without (100 plus 16) give the same split
    ' at the parameters' rate, in the account and in its line.
    <Fact>
    Public Sub Ordenar_PricesWithOrWithoutIva_SameSplit()
        ' A gross price of 116 with iva 0 and a net 100 with iva 16 must both split into 100 and
        ' 16. The same note is posted twice, and each post gets its own folio.
        For Each p In {Plu("20001", 1, 116D, 116D, 0D), Plu("20001", 1, 100D, 100D, 16D)}
            Dim res = Ordenar(Nota("WEB-9302", 1, {p}, {Pago("92093", 116D)}), HttpStatusCode.OK)
            Dim id = Ptr(res("folio").ToString())
            Assert.Equal(100D, CDec(Pdv("SELECT PdvCta_SubCalc FROM PdvCta WHERE PdvCta_Con = " & id)), 4)
            Assert.Equal(16D, CDec(Pdv("SELECT PdvCta_IvaCalc FROM PdvCta WHERE PdvCta_Con = " & id)), 4)
            Assert.Equal(100D, CDec(Pdv("SELECT PdvCdx_SubCalc FROM PdvCdx WHERE PdvCdx_Ptr = " & id)), 4)
            Assert.Equal(16D, CDec(Pdv("SELECT PdvCdx_IvaCalc FROM PdvCdx WHERE PdvCdx_Ptr = " & id)), 4)
            ' The 116 paid with PLU 92093 is held in PdvCta_92.
            Assert.Equal(116D, CDec(Pdv("SELECT PdvCta_92 FROM PdvCta WHERE PdvCta_Con = " & id)))
        Next
    End Sub

    ' An order without payments: no payment rows, the account carries no amounts, its lines keep
    ' theirs.
    <Fact>
    Public Sub Ordenar_WithoutPayment_AccountWithoutAmounts()
        ' With an empty payment list, the header subtotal and its split stay 0. The line keeps its
        ' 18 but has no split either.
        Dim res = Ordenar(Nota("WEB-9303", 1, {Plu("10002", 1, 18D, 18D, 2.88D)}, {}), HttpStatusCode.OK)
        Dim id = Ptr(res("folio").ToString())
        Assert.Equal(0D, CDec(Pdv("SELECT PdvCta_Sub FROM PdvCta WHERE PdvCta_Con = " & id)))
        Assert.Equal(0D, CDec(Pdv("SELECT PdvCta_SubCalc FROM PdvCta WHERE PdvCta_Con = " & id)))
        Assert.Equal(0, CInt(Pdv("SELECT COUNT(*) FROM PdvPag WHERE PdvPag_Ptr = " & id)))
        Assert.Equal(18D, CDec(Pdv("SELECT PdvCdx_Sub FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
        Assert.Equal(0D, CDec(Pdv("SELECT PdvCdx_SubCalc FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
    End Sub

    ' The PayPal folio switch of the settings adds the two marker lines (no amounts) to the
    ' account and to the kitchen ticket.
    <Fact>
    Public Sub Ordenar_FolioPaypalSwitch_AddsMarkerLines()
        ' Switched off again in Finally so later orders get no marker lines.
        Sqlite("UPDATE WebAPI_Pdv_Prm SET folPaypal = 1 WHERE suc = 0")
        Try
            Dim res = Ordenar(Nota("WEB-9304", 1, {Plu("10002", 1, 18D, 18D, 2.88D)}, {Pago("91093", 20.88D)}), HttpStatusCode.OK)
            Dim id = Ptr(res("folio").ToString())
            ' Three lines: the product and the two markers.
            Assert.Equal(3, CInt(Pdv("SELECT COUNT(*) FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
            ' Both markers use PLU 88992. One is named "*Folio Paypal" with quantity 0; the other
            ' is "*" plus the order's folioPaypal, here "PP-WEB-9304".
            Assert.Equal(1, CInt(Pdv("SELECT COUNT(*) FROM PdvCdx WHERE PdvCdx_Plu = '88992' AND PdvCdx_NomL = '*Folio Paypal' AND PdvCdx_Can = 0 AND PdvCdx_NomC IS NULL AND PdvCdx_Ptr = " & id)))
            Assert.Equal(1, CInt(Pdv("SELECT COUNT(*) FROM PdvCdx WHERE PdvCdx_Plu = '88992' AND PdvCdx_NomL = '*PP-WEB-9304' AND PdvCdx_Ptr = " & id)))
            ' The markers add nothing, so the subtotal stays the product's 18.
            Assert.Equal(18D, CDec(Pdv("SELECT PdvCta_Sub FROM PdvCta WHERE PdvCta_Con = " & id)))
            ' The kitchen ticket gets its own 88992 marker with quantity '9999'. It is found
            ' through the ticket whose account is the padded folio.
            Assert.Equal(1, CInt(Pdv("SELECT COUNT(*) FROM PdvCdxTab WHERE PdvCdxTab_Plu = '88992' AND PdvCdxTab_Can = '9999' AND PdvCdxTab_Cve = (SELECT PdvCtaTab_Cve FROM PdvCtaTab WHERE PdvCtaTab_Cta = '" & res("folio").ToString().PadLeft(6, "0"c) & "')")))
        Finally
            Sqlite("UPDATE WebAPI_Pdv_Prm SET folPaypal = 0 WHERE suc = 0")
        End Try
    End Sub

    ' The parameters' flag vector is read per order; one too short for its switches is only
    ' logged and the order still lands with the split.
    <Fact>
    Public Sub Ordenar_VecPdvTooShort_OrderStillLands()
        ' The current flag vector is saved and written back in Finally.
        Dim vec = Pdv("SELECT PdvPrm_VecPdv FROM PdvPrm WHERE PdvPrm_Cve = '0001'").ToString()
        Pdv("UPDATE PdvPrm SET PdvPrm_VecPdv = '1' WHERE PdvPrm_Cve = '0001'")
        Try
            Dim res = Ordenar(Nota("WEB-9305", 1, {Plu("20001", 1, 116D, 116D, 0D)}, {Pago("91093", 116D)}), HttpStatusCode.OK)
            ' With the one-character vector the gross 116 still splits to a net of 100.
            Assert.Equal(100D, CDec(Pdv("SELECT PdvCta_SubCalc FROM PdvCta WHERE PdvCta_Con = " & Ptr(res("folio").ToString()))), 4)
        Finally
            Pdv("UPDATE PdvPrm SET PdvPrm_VecPdv = '" & vec & "' WHERE PdvPrm_Cve = '0001'")
        End Try
    End Sub

    ' An unknown product is written with an empty name, as the code's catalogue lookup leaves
    ' it; an unknown waiter and an empty body get the code's error answers and write no account.
    <Fact>
    Public Sub Ordenar_UnknownProductWaiterOrEmptyBody()
        Dim res = Ordenar(Nota("WEB-9306", 1, {Plu("10001", 1, 25.5D, 25.5D, 4.08D), Plu("77777", 1, 10D, 10D, 0D)}, {Pago("91093", 39.58D)}), HttpStatusCode.OK)
        ' RTRIM makes the comparison independent of padding in the name column.
        Assert.Equal("", CStr(Pdv("SELECT RTRIM(PdvCdx_NomL) FROM PdvCdx WHERE PdvCdx_Plu = '77777' AND PdvCdx_Ptr = " & Ptr(res("folio").ToString()))))
        ' The account count is taken after the successful order, so the three refused posts must
        ' leave it unchanged.
        Dim count = CInt(Pdv("SELECT COUNT(*) FROM PdvCta"))
        ' Unknown waiter 9999 gives 400 with body status 4411.
        res = Ordenar(Nota("WEB-9307", 1, {Plu("10001", 1, 25.5D, 25.5D, 4.08D)}, {}, mesero:="9999"), HttpStatusCode.BadRequest)
        Assert.Equal("4411", res("status").ToString())
        ' An empty body gives 4044, and "{}" gives 4410.
        res = Ordenar("", HttpStatusCode.BadRequest)
        Assert.Equal("4044", res("status").ToString())
        res = Ordenar("{}", HttpStatusCode.BadRequest)
        Assert.Equal("4410", res("status").ToString())
        Assert.Equal(count, CInt(Pdv("SELECT COUNT(*) FROM PdvCta")))
    End Sub

    ' v2/order: a signed-on server's order lands through the same order code and answers 201;
    ' once signed off it is refused.
    <Fact>
    Public Sub V2Order_PlacesTheOrder()
        ' The server's v2 token.
        Dim token = s.TokenV2("9303", "3030", "93")
        ' Signing on with PATCH v2/login is needed before v2/order accepts the token.
        Assert.Equal(HttpStatusCode.OK, s.Send(New HttpMethod("PATCH"), "v2/login", token).StatusCode)
        Try
            Dim resp = s.Send(HttpMethod.Post, "v2/order", token, Nota("API-9303", 2, {Plu("10001", 1, 25.5D, 25.5D, 4.08D), Plu("10002", 1, 18D, 18D, 2.88D)}, {Pago("92093", 50.46D)}))
            Dim text = resp.Content.ReadAsStringAsync().Result
            Assert.True(resp.StatusCode = HttpStatusCode.Created, CInt(resp.StatusCode) & " " & text)
            Dim res = JObject.Parse(text)
            Assert.Equal("201", res("status").ToString())
            Dim folio = res("folio").ToString()
            ' The Location header ends with the folio.
            Assert.EndsWith("/" & folio, resp.Headers.Location.ToString())
            Dim id = Ptr(folio)
            ' The subtotal is 25.5 + 18 = 43.5. PdvCta_92 holds the 50.46 paid, which is 43.5 +
            ' 4.08 + 2.88.
            Assert.Equal(43.5D, CDec(Pdv("SELECT PdvCta_Sub FROM PdvCta WHERE PdvCta_Con = " & id)))
            Assert.Equal(50.46D, CDec(Pdv("SELECT PdvCta_92 FROM PdvCta WHERE PdvCta_Con = " & id)))
            Assert.Equal(2, CInt(Pdv("SELECT COUNT(*) FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
            Assert.Equal(1, CInt(Pdv("SELECT COUNT(*) FROM PdvPag WHERE PdvPag_Ptr = " & id)))
        Finally
            ' Signs off even when an assert fails, so the server is left signed off.
            s.Send(New HttpMethod("PATCH"), "v2/logoff", token)
        End Try
        ' After signing off, the same token is refused with 403.
        Assert.Equal(HttpStatusCode.Forbidden, s.Send(HttpMethod.Post, "v2/order", token, Nota("API-9304", 1, {Plu("10001", 1, 25.5D, 25.5D, 4.08D)}, {})).StatusCode)
    End Sub

    ' cuenta/{accountid}/ordenar: the products join the open account's lines; a closed or
    ' unknown account is not found.
    <Fact>
    Public Sub CuentaOrdenar_AddsToTheOpenAccount()
        ' 930001 is the open account. The route takes its PdvCta_Con key, not its number.
        Dim id = Ptr("930001")
        Dim count = CInt(Pdv("SELECT COUNT(*) FROM PdvCta"))
        ' Sent without a bearer token.
        Dim resp = s.Send(HttpMethod.Post, "cuenta/" & id & "/ordenar", json:=Nota("MESA-9301", 1, {Plu("10001", 2, 25.5D, 51D, 8.16D)}, {}))
        Dim text = resp.Content.ReadAsStringAsync().Result
        Assert.True(resp.StatusCode = HttpStatusCode.OK, CInt(resp.StatusCode) & " " & text)
        Dim res = JObject.Parse(text)
        Assert.Equal("200", res("status").ToString())
        Assert.Equal("930001", res("folio").ToString())
        ' No new account is created; the answer's folio is the existing account number.
        Assert.Equal(count, CInt(Pdv("SELECT COUNT(*) FROM PdvCta")))
        ' The count of two includes the line posted here, whose subtotal is 51 and whose account
        ' number is 930001.
        Assert.Equal(2, CInt(Pdv("SELECT COUNT(*) FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
        Assert.Equal(51D, CDec(Pdv("SELECT PdvCdx_Sub FROM PdvCdx WHERE PdvCdx_Plu = '10001' AND PdvCdx_Ptr = " & id)))
        Assert.Equal("930001", Pdv("SELECT PdvCdx_Cta FROM PdvCdx WHERE PdvCdx_Plu = '10001' AND PdvCdx_Ptr = " & id).ToString().Trim())

        ' 930002 and a key of 999999 both answer 404 with the not-found text.
        For Each other In {Ptr("930002"), 999999}
            resp = s.Send(HttpMethod.Post, "cuenta/" & other & "/ordenar", json:=Nota("MESA-9302", 1, {Plu("10001", 1, 25.5D, 25.5D, 4.08D)}, {}))
            Assert.Equal(HttpStatusCode.NotFound, resp.StatusCode)
            Assert.Contains("no fue encontrado", resp.Content.ReadAsStringAsync().Result)
        Next
        ' Neither refused post adds an account.
        Assert.Equal(count, CInt(Pdv("SELECT COUNT(*) FROM PdvCta")))
    End Sub
End Class
