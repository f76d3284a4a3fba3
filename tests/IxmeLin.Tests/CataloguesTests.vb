Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' Catalogue routes (products, sale types, tax tables, boards, terminal, parameters) over HTTP
''' through Startup, against the SQL Server stand-in with the rows of seed/catalogues.sql.
''' </summary>
<Collection("Sql")>
Public Class CataloguesTests

    Private ReadOnly s As SqlFixture

    Public Sub New(fixture As SqlFixture)
        s = fixture
    End Sub

    Private Function GetText(route As String, Optional bearer As String = Nothing, Optional status As HttpStatusCode = HttpStatusCode.OK) As String
        Dim resp = s.Send(HttpMethod.Get, route, bearer)
        Dim text = resp.Content.ReadAsStringAsync().Result
        Assert.True(resp.StatusCode = status, route & ": " & CInt(resp.StatusCode) & " " & text)
        Return text
    End Function

    Private Shared Function Find(items As JToken, key As String, value As String) As JToken
        Return Enumerable.First(items, Function(p) p(key).ToString() = value)
    End Function

    Private Shared Function Keys(items As JToken, key As String) As String()
        Return items.Select(Function(p) p(key).ToString()).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray()
    End Function

    Private Function CardexCount(uri As String) As Long
        Using conn As New SQLiteConnection(CalraRen.Vars.mStrSQLiteDataDBConnString)
            Using cmd As New SQLiteCommand("SELECT count(*) FROM cardex WHERE requestUri = @u", conn)
                cmd.Parameters.AddWithValue("@u", uri)
                conn.Open()
                Return CLng(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' plus (and its alias getplus): every product with its names, prices and tables; the call is
    ' in the cardex and in the activity log.
    <Theory>
    <InlineData("plus")>
    <InlineData("getplus")>
    Public Sub Plus_AnswersTheCatalogue(route As String)
        Dim rs = JObject.Parse(GetText(route, s.Token()))
        Assert.Equal("200", rs("status").ToString())
        Assert.Equal({"1", "10", "10001", "10002", "2", "20001"}, Keys(rs("plus"), "Cve"))
        Dim cola = Find(rs("plus"), "Cve", "10001")
        Assert.Equal("REFRESCO DE COLA 355 ML", cola("NomL").ToString())
        Assert.Equal(25.5D, cola("Pre1").Value(Of Decimal))
        Assert.Equal("1", cola("TabIva").ToString())
        Dim burger = Find(rs("plus"), "Cve", "20001")
        Assert.Equal("101", burger("Tab").ToString())
        Assert.Equal(95D, burger("Pre2").Value(Of Decimal))
        Assert.Equal(1L, CardexCount("/" & route))
        Assert.Contains("REQUEST GET PdvPlusCat -- %", File.ReadAllText(Global.IxmeLin.WebApi_VarsSubsFunc.mPathWEBAPI & "Logs/WebApi_Activity.log".Replace("/", Path.DirectorySeparatorChar)))
    End Sub

    ' cat=1: only the categories (codes of up to three characters), names only.
    <Fact>
    Public Sub Plus_CategoryFilter()
        Dim rs = JObject.Parse(GetText("plus?cat=1", s.Token()))
        Assert.Equal({"1", "10", "2"}, Keys(rs("plus"), "Cve"))
        Assert.Equal("BEBIDAS", Find(rs("plus"), "Cve", "1")("NomL").ToString())
    End Sub

    ' plus/{plu} is a code prefix; noNull=1 drops the '0' tables and zero prices.
    <Fact>
    Public Sub PlusByCode_PrefixAndNoNull()
        Dim rs = JObject.Parse(GetText("getplus/1000?noNull=1", s.Token()))
        Assert.Equal({"10001", "10002"}, Keys(rs("plus"), "Cve"))
        Dim agua = Find(rs("plus"), "Cve", "10002")
        Assert.Null(agua("Tab"))
        Assert.Null(agua("Pre3"))
        Assert.Equal(18D, agua("Pre1").Value(Of Decimal))
    End Sub

    ' A product that does not exist: HTTP 200 with status 404 and no products in the body.
    <Fact>
    Public Sub PlusByCode_Unknown_Is404InTheBody()
        Dim rs = JObject.Parse(GetText("plus/99999", s.Token()))
        Assert.Equal("404", rs("status").ToString())
        Assert.Equal(0, rs("count").Value(Of Integer))
        Assert.Empty(rs("plus"))
    End Sub

    <Theory>
    <InlineData("tiposdeventa")>
    <InlineData("gettpovta")>
    Public Sub SaleTypes(route As String)
        Dim text = GetText(route, s.Token())
        Assert.Contains("PARA LLEVAR", text)
        Assert.Contains("A DOMICILIO", text)
    End Sub

    <Theory>
    <InlineData("tablasiva")>
    <InlineData("gettabiva")>
    Public Sub TaxTables(route As String)
        Dim text = GetText(route, s.Token())
        Assert.Contains("16", text)
        Assert.Contains("8", text)
    End Sub

    ' v1 routes without a token: 401, nothing reaches the back end.
    <Theory>
    <InlineData("plus")>
    <InlineData("gettabiva")>
    Public Sub V1_NoToken_Is401(route As String)
        Dim before = CardexCount("/" & route)
        Assert.Equal(HttpStatusCode.Unauthorized, s.Send(HttpMethod.Get, route).StatusCode)
        Assert.Equal(before, CardexCount("/" & route))
    End Sub

    ' v2 routes take a server's token (v2 audience): products with their category flag, sale
    ' types, tax; a v1 token is refused.
    <Fact>
    Public Sub V2_Catalogues()
        Dim token = s.TokenV2("9103", "3333", "02")
        Dim plus = JArray.Parse(GetText("v2/plu", token))
        Assert.Equal(6, plus.Count())
        Assert.True(Find(plus, "plu", "1")("category").Value(Of Boolean))
        Assert.False(Find(plus, "plu", "10001")("category").Value(Of Boolean))
        Assert.Equal(89.9D, Find(plus, "plu", "20001")("precio1").Value(Of Decimal))
        Dim one = JArray.Parse(GetText("v2/plu/20001", token))
        Assert.Equal("HAMBURGUESA SENCILLA", one(0)("nombre_largo").ToString())
        Assert.Equal("[]", GetText("v2/plu/99999", token, HttpStatusCode.NotFound).Replace(vbCr, "").Replace(vbLf, "").Replace(" ", ""))
        Assert.Contains("COMEDOR", GetText("v2/salestype", token))
        Assert.Contains("16", GetText("v2/tax", token))
        Assert.Equal(HttpStatusCode.Unauthorized, s.Send(HttpMethod.Get, "v2/plu", s.Token()).StatusCode)
    End Sub

    ' The tablet back end's anonymous routes: products from V_Plus.
    <Fact>
    Public Sub Backend_Plu_AllAndCategories()
        Dim all = JArray.Parse(GetText("plu"))
        Assert.Equal(6, all.Count)
        Dim cola = Find(all, "id", "10001")
        Assert.Equal(25.5D, cola("precio1").Value(Of Decimal))
        Assert.False(cola("category").Value(Of Boolean))
        Assert.Equal({"1", "2"}, Keys(JArray.Parse(GetText("plu/categorias")), "id"))
        Assert.Equal(6, JArray.Parse(GetText("plu/sub-categorias")).Count)
    End Sub

    ' plu/categorias/{c}/{importe}: products priced above 75% and below 125% of importe.
    <Fact>
    Public Sub Backend_Plu_PriceBand()
        Assert.Equal({"10002"}, Keys(JArray.Parse(GetText("plu/categorias/1/20")), "id"))
        Assert.Equal({"10001", "10002"}, Keys(JArray.Parse(GetText("plu/categorias/1/22")), "id"))
        Assert.Equal({"20001"}, Keys(JArray.Parse(GetText("plu/categorias/2/90")), "id"))
        Assert.Empty(JArray.Parse(GetText("plu/categorias/1/1000")))
    End Sub

    ' plu/{pos}: whether a product is placed on that terminal slot (1) or not (0).
    <Fact>
    Public Sub Backend_PluPos()
        Assert.Equal("1", GetText("plu/02"))
        Assert.Equal("0", GetText("plu/77"))
    End Sub

    <Fact>
    Public Sub Backend_Tableros()
        Dim boards = JArray.Parse(GetText("tableros"))
        Dim b1 = Find(boards, "id", "001")
        Assert.Equal("TABLERO BEBIDAS", b1("descripcion").ToString())
        Assert.Equal("000", b1("aspecto").ToString())
        Assert.Equal("00e", b1("pos").ToString())
    End Sub

    ' tableros/{id}: one element per category (first digit of the product) with its buttons and
    ' their products; a .bmp image is dropped.
    <Fact>
    Public Sub Backend_TableroId_GroupsButtonsByCategory()
        Dim cats = JArray.Parse(GetText("tableros/001"))
        Assert.Equal(2, cats.Count)
        Assert.Equal("BEBIDAS", cats(0)("categoria")("nombre_largo").ToString())
        Dim items = cats(0)("items_tablero")
        Assert.Equal({"10001", "10002"}, Keys(items, "plu_id"))
        Dim cola = Find(items, "plu_id", "10001")
        Assert.Equal("COLA", cola("nombre").ToString())
        Assert.Equal(25.5D, cola("plu_vista")("precio1").Value(Of Decimal))
        Dim burger = cats(1)("items_tablero")(0)
        Assert.Equal("ALIMENTOS", cats(1)("categoria")("nombre_largo").ToString())
        Assert.Equal(JTokenType.Null, burger("img").Type)
    End Sub

    ' tableros/android/{id}: the first page's buttons that the configuration does not leave
    ' empty ('e'); an unknown board gives the not-found answer.
    <Fact>
    Public Sub Backend_TableroAndroid()
        Dim tiles = JArray.Parse(GetText("tableros/android/1"))
        Assert.Equal(2, tiles.Count)
        Assert.Contains("REFRESCO", tiles.ToString())
        Assert.Empty(JArray.Parse(GetText("tableros/secondBoard/1")))
        Assert.Contains("no fue encontrado", GetText("tableros/android/77", status:=HttpStatusCode.NotFound))
    End Sub

    <Fact>
    Public Sub Backend_ParametrosTerminalTipoVenta()
        Dim prm = JArray.Parse(GetText("parametrosGenerales"))
        Assert.Equal(1, prm(0)("id").Value(Of Integer))
        Assert.Equal("5.2.1", prm(0)("softversion").ToString())
        Dim pos = Find(JArray.Parse(GetText("terminal")), "id", "02")
        Assert.Equal("TABLETA 1", pos("descripcion").ToString())
        Assert.Equal("TERRAZA", pos("descripcion_loc").ToString())
        Assert.Equal("TABLERO BEBIDAS", pos("descripcion_tablero_inicial").ToString())
        Assert.Equal(2, pos("tipo").Value(Of Integer))
        Dim tipos = JArray.Parse(GetText("tipoVenta/getAll"))
        Assert.Equal("PARA LLEVAR", Find(tipos, "id", "2")("descripcion").ToString())
        Assert.Equal(1, Find(tipos, "id", "2")("let").Value(Of Integer))
    End Sub
End Class
