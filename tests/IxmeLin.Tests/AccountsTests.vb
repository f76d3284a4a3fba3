Imports System.Data.SQLite
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' Employees, servers and accounts routes over HTTP through Startup, against the SQL Server
''' stand-in with the rows of seed/catalogues.sql and seed/accounts.sql.
''' </summary>
<Collection("Sql")>
Public Class AccountsTests

    Private ReadOnly s As SqlFixture

    Public Sub New(fixture As SqlFixture)
        s = fixture
    End Sub

    ''' <summary>
    ''' Sends through the fixture, blocks on the body with Result, and fails unless the status
    ''' equals the expected one (200 when none is given); the failure text carries the route, the
    ''' numeric status and the body, and the body is returned for parsing.
    ''' </summary>
    Private Function Call_(method As HttpMethod, route As String, Optional json As String = Nothing, Optional bearer As String = Nothing, Optional status As HttpStatusCode = HttpStatusCode.OK) As String
        Dim resp = s.Send(method, route, bearer, json)
        Dim text = resp.Content.ReadAsStringAsync().Result
        Assert.True(resp.StatusCode = status, route & ": " & CInt(resp.StatusCode) & " " & text)
        Return text
    End Function

    ''' <summary>
    ''' Runs one statement on BDPdv through the fixture and returns its first value; V2_Server also
    ''' uses it for an UPDATE and ignores the result.
    ''' </summary>
    Private Function Pdv(sql As String) As Object
        Return s.Scalar("BDPdv", sql)
    End Function

    ''' <summary>
    ''' Opens the back end's own SQLite store through the connection string held in CalraRen.Vars,
    ''' where the v2 routes keep terminal and user sign-on status; SQLite returns integer columns as
    ''' Long, hence the 1L and 0L in the asserts.
    ''' </summary>
    Private Function Sqlite(sql As String) As Object
        Using conn As New SQLiteConnection(CalraRen.Vars.mStrSQLiteDataDBConnString)
            Using cmd As New SQLiteCommand(sql, conn)
                conn.Open()
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' empleado: every employee as the view reads them.
    <Fact>
    Public Sub Empleado_ListsTheEmployees()
        Dim emps = JArray.Parse(Call_(HttpMethod.Get, "empleado"))
        ' First throws when no employee has id 9101, so a missing seed row fails here instead of
        ' as a null further down.
        Dim uno = Enumerable.First(emps, Function(e) e("id").ToString() = "9101")
        Assert.Equal("MESERO UNO", uno("nombre_largo").ToString())
        Assert.Equal(1, uno("turno").Value(Of Integer))
        Assert.Equal(5, uno("max_ctas").Value(Of Integer))
    End Sub

    ' A waiter on shift logs in on an allowed terminal and out again: PdvEmp_Sta follows.
    <Fact>
    Public Sub Empleado_LoginThenLogout()
        ' A status of 1 in the reply goes with PdvEmp_Sta turning to "1" below; 9104 and terminal
        ' 2 are the waiter and terminal this login is expected to accept.
        Dim login = JObject.Parse(Call_(HttpMethod.Post, "empleado/login", "{""num_empleado"":""9104"",""pos"":""2"",""ipTablet"":""127.0.0.1""}"))
        Assert.Equal(1, login("status").Value(Of Integer))
        ' The backend log has the response without the waiter's password.
        Dim log = IO.File.ReadAllText((CalraRen.Vars.mPathDocsPdv & "Logs/BackendPdv/Api_Debug_.log").Replace("\", "/").Replace("/", IO.Path.DirectorySeparatorChar))
        Assert.Contains("MESERO CUATRO", log)
        Assert.DoesNotContain("""contrasena"":""4444""", log)
        ' Trim removes any padding the column brings back before the one-character compare.
        Assert.Equal("1", Pdv("SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Cve = '9104'").ToString().Trim())
        Dim logout = JObject.Parse(Call_(HttpMethod.Post, "empleado/logout", "{""num_empleado"":""9104""}"))
        Assert.Equal(0, logout("status").Value(Of Integer))
        Assert.Equal("0", Pdv("SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Cve = '9104'").ToString().Trim())
    End Sub

    ' The rules of the login: off shift, unknown waiter.
    <Fact>
    Public Sub Empleado_Login_OffShiftOrUnknown()
        ' Both refusals answer 404 and differ only in the message; the last line checks that a
        ' refused login leaves 9102's status at "0".
        Assert.Contains("no está en turno", Call_(HttpMethod.Post, "empleado/login", "{""num_empleado"":""9102"",""pos"":""1""}", status:=HttpStatusCode.NotFound))
        Assert.Contains("no fue encontrado", Call_(HttpMethod.Post, "empleado/login", "{""num_empleado"":""9999"",""pos"":""1""}", status:=HttpStatusCode.NotFound))
        Assert.Equal("0", Pdv("SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Cve = '9102'").ToString().Trim())
    End Sub

    ' Open an account, change its status, rename it and read it back.
    <Fact>
    Public Sub Cuenta_OpenChangeStatusRenameRead()
        Dim opened = JObject.Parse(Call_(HttpMethod.Post, "cuenta/abrir", "{""num_cuenta"":""910050"",""tipo_cuenta"":1,""pos"":""1"",""num_personas"":3,""num_notas"":1,""num_empleado"":""9101"",""nombre_cuenta"":""MESA 50""}"))
        Dim id = opened("id").Value(Of Integer)
        Assert.True(id > 0)
        Assert.Equal("910050", Pdv("SELECT PdvCta_Cta FROM PdvCta WHERE PdvCta_Con = " & id).ToString().Trim())
        ' Opening the same account number again while it is open answers 500 with this message,
        ' not 404.
        Assert.Contains("ya se encuentra abierta", Call_(HttpMethod.Post, "cuenta/abrir", "{""num_cuenta"":""910050"",""tipo_cuenta"":1,""pos"":""1"",""num_personas"":3,""num_notas"":1,""num_empleado"":""9101""}", status:=HttpStatusCode.InternalServerError))

        ' Status goes in as the string "2" and comes back as the string sta, and the row's
        ' PdvCta_Sta must follow.
        Dim changed = JObject.Parse(Call_(HttpMethod.Post, "cuenta/" & id & "/cambiarStatus", "{""status"":""2""}"))
        Assert.Equal(id, changed("id").Value(Of Integer))
        Assert.Equal("2", changed("sta").ToString())
        Assert.Equal("2", Pdv("SELECT PdvCta_Sta FROM PdvCta WHERE PdvCta_Con = " & id).ToString().Trim())

        ' The rename takes the field name and answers with nombre_cuenta.
        Dim renamed = JObject.Parse(Call_(HttpMethod.Put, "cuenta/" & id, "{""name"":""TERRAZA 5""}"))
        Assert.Equal("TERRAZA 5", renamed("nombre_cuenta").ToString())

        ' checkPrintTimes returns the whole account, so it serves here as the read-back of the
        ' number, people count and new name.
        Dim read = JObject.Parse(Call_(HttpMethod.Get, "cuenta/checkPrintTimes/" & id))
        Assert.Equal("910050", read("cuenta").ToString().Trim())
        Assert.Equal(3, read("num_personas").Value(Of Integer))
        Assert.Equal("TERRAZA 5", read("nombre_cuenta").ToString().Trim())
    End Sub

    ' An account that does not exist: the not-found answers.
    <Fact>
    Public Sub Cuenta_Unknown()
        Assert.Contains("no existe", Call_(HttpMethod.Get, "cuenta/checkPrintTimes/99999", status:=HttpStatusCode.NotFound))
        Assert.Contains("no existe", Call_(HttpMethod.Put, "cuenta/99999", "{""name"":""X""}", status:=HttpStatusCode.NotFound))
        ' Unlike the two 404s above, an unknown account's status change answers 500 whose message
        ' is null.
        Assert.Contains("""message"":null", Call_(HttpMethod.Post, "cuenta/99999/cambiarStatus", "{""status"":""2""}", status:=HttpStatusCode.InternalServerError))
    End Sub

    ' The lists: all accounts, the open ones, an employee's, and an employee's count.
    <Fact>
    Public Sub Cuenta_Lists()
        Dim all = JArray.Parse(Call_(HttpMethod.Get, "cuenta"))
        Assert.Contains(all, Function(c) c("cuenta").ToString().Trim() = "910003")
        Dim open = JArray.Parse(Call_(HttpMethod.Get, "cuenta/allOpenAccounts"))
        Assert.Contains(open, Function(c) c("cuenta").ToString().Trim() = "910001")
        ' 910003 shows in the full list but not among the open accounts.
        Assert.DoesNotContain(open, Function(c) c("cuenta").ToString().Trim() = "910003")
        Dim mine = JArray.Parse(Call_(HttpMethod.Get, "cuenta/9101"))
        Assert.Contains(mine, Function(c) c("cuenta").ToString().Trim() = "910002")
        ' Every account in the employee's list must carry 9101 as its opener, not just contain
        ' 910002.
        Assert.All(mine, Sub(c) Assert.Equal("9101", c("empleado_abridor_num").ToString().Trim()))
        ' The count route answers a bare number, not JSON; the expected text is the live count of
        ' 9101's rows with PdvCta_StaAbi "0", so accounts opened by earlier tests are counted too.
        Assert.Equal(CInt(Pdv("SELECT COUNT(*) FROM PdvCta WHERE PdvCta_Abr = '9101' AND PdvCta_StaAbi = '0'")).ToString(),
                     Call_(HttpMethod.Get, "cuenta/getCountAllCuentasEmpleado/9101"))
    End Sub

    ' cuentaAutomatica: each call takes the next number from sp_FolioCta.
    <Fact>
    Public Sub Cuenta_Automatica_Advances()
        Dim first = JObject.Parse(Call_(HttpMethod.Get, "cuenta/cuentaAutomatica"))
        Dim second = JObject.Parse(Call_(HttpMethod.Get, "cuenta/cuentaAutomatica"))
        Dim a = first("folio").Value(Of Integer)
        Dim b = second("folio").Value(Of Integer)
        Assert.True(first("status").Value(Of Boolean))
        ' Only the step between two calls is checked, since earlier calls may already have moved
        ' the folio; the parameter row 0001 must then hold the number just handed out.
        Assert.Equal(a + 1, b)
        Assert.Equal(b, CInt(Pdv("SELECT PdvPrm_FolCta FROM PdvPrm WHERE PdvPrm_Cve = '0001'")))
    End Sub

    ' checkPrintTimes answers the account with its print counter; imprimirCuenta queues the
    ' account for printing (PdvImpTab, one row per account).
    <Fact>
    Public Sub Cuenta_PrintCounterAndQueue()
        Dim id = CInt(Pdv("SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Cta = '910002'"))
        ' The seed leaves account 910002 with a print counter of 2.
        Assert.Equal(2, JObject.Parse(Call_(HttpMethod.Get, "cuenta/checkPrintTimes/" & id))("numero_impreso").Value(Of Integer))
        Dim resp = JObject.Parse(Call_(HttpMethod.Post, "cuenta/imprimirCuenta/" & id & "?pos=1&emp_imp=9101"))
        Assert.Equal(id, resp("ptr").Value(Of Integer))
        ' A second request from terminal 2 for the same account must not add a row, giving the
        ' count of 1 below.
        Call_(HttpMethod.Post, "cuenta/imprimirCuenta/" & id & "?pos=2&emp_imp=9101")
        Assert.Equal(1, CInt(Pdv("SELECT COUNT(*) FROM PdvImpTab WHERE PdvImpTab_Ptr = " & id)))
        ' A non-numeric terminal makes the print request answer 500 with this message.
        Assert.Contains("error al imprimir", Call_(HttpMethod.Post, "cuenta/imprimirCuenta/" & id & "?pos=x&emp_imp=9101", status:=HttpStatusCode.InternalServerError))
    End Sub

    ' cardex/{cuentaId}: the account's lines with their products.
    <Fact>
    Public Sub Cardex_AccountLines()
        Dim id = CInt(Pdv("SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Cta = '910001'"))
        Dim lines = JArray.Parse(Call_(HttpMethod.Get, "cardex/" & id))
        ' Account 910001 has exactly two lines; product 10001's line carries its account id, a
        ' decimal subtotal and the product nested under plu.
        Assert.Equal(2, lines.Count)
        Dim cola = Enumerable.First(lines, Function(l) l("plu_id").ToString().Trim() = "10001")
        Assert.Equal(id, cola("cuenta_perteneciente").Value(Of Integer))
        Assert.Equal(25.5D, cola("sub").Value(Of Decimal))
        Assert.Equal("REFRESCO DE COLA 355 ML", cola("plu")("nombre_largo").ToString())
    End Sub

    ' v2 login signs the server and the terminal on, logoff signs them off; releaseconcurrency
    ' clears every sign-on.
    <Fact>
    Public Sub V2_LoginLogoffRelease()
        ' The same token serves every request below; the sign-on state it creates is checked both
        ' in BDPdv (employee and terminal) and in the back end's SQLite store.
        Dim token = s.TokenV2("9103", "3333", "91")
        Dim resp = s.Send(New HttpMethod("PATCH"), "v2/login", token)
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Equal("1", Pdv("SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Cve = '9103'").ToString().Trim())
        Assert.Equal("1", Pdv("SELECT PdvPos_Sta FROM PdvPos WHERE PdvPos_Cve = '91'").ToString().Trim())
        Assert.Equal(1L, Sqlite("SELECT status FROM pdvApiTerminals WHERE terminal = '91'"))
        ' Logging in again with the same token while already signed on answers 403.
        Assert.Equal(HttpStatusCode.Forbidden, s.Send(New HttpMethod("PATCH"), "v2/login", token).StatusCode)

        Assert.Equal(HttpStatusCode.OK, s.Send(New HttpMethod("PATCH"), "v2/logoff", token).StatusCode)
        Assert.Equal("0", Pdv("SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Cve = '9103'").ToString().Trim())
        ' After logoff the user row in pdvApiUsers reads 0, while the employee row in BDPdv goes
        ' back to "0".
        Assert.Equal(0L, Sqlite("SELECT status FROM pdvApiUsers WHERE user = '9103'"))

        ' Signs on again so releaseconcurrency has an employee, a terminal and a terminal row to
        ' clear.
        Assert.Equal(HttpStatusCode.OK, s.Send(New HttpMethod("PATCH"), "v2/login", token).StatusCode)
        Assert.Equal(HttpStatusCode.OK, s.Send(New HttpMethod("PATCH"), "v2/releaseconcurrency", token).StatusCode)
        Assert.Equal("0", Pdv("SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Cve = '9103'").ToString().Trim())
        Assert.Equal("0", Pdv("SELECT PdvPos_Sta FROM PdvPos WHERE PdvPos_Cve = '91'").ToString().Trim())
        Assert.Equal(0L, Sqlite("SELECT status FROM pdvApiTerminals WHERE terminal = '91'"))
    End Sub

    ' v2 server: the list and one server (password in base64); an unknown id is 404.
    <Fact>
    Public Sub V2_Server()
        Dim token = s.TokenV2("9103", "3333", "91")
        ' Sets 9101's cash before the read so efectivo_caja has a known value to compare.
        Pdv("UPDATE PdvEmp SET PdvEmp_EfeCaj = 150.75 WHERE PdvEmp_Cve = '9101'")
        Dim all = JArray.Parse(Call_(HttpMethod.Get, "v2/server", bearer:=token))
        Assert.Contains(all, Function(x) x("id").ToString() = "9101")
        Dim one = JArray.Parse(Call_(HttpMethod.Get, "v2/server/9101", bearer:=token))
        Assert.Equal("MESERO UNO", one(0)("nombre_largo").ToString())
        ' The password is expected as the base64 of the UTF-8 bytes of 1111.
        Assert.Equal(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("1111")), one(0)("password").ToString())
        Assert.Equal(150.75D, one(0)("efectivo_caja").Value(Of Decimal))
        Assert.Equal(HttpStatusCode.NotFound, s.Send(HttpMethod.Get, "v2/server/9999", token).StatusCode)
    End Sub

    ' A server without role 9: releaseconcurrency and the server list are refused; another
    ' server's record too.
    <Fact>
    Public Sub V2_WithoutRole_IsRefused()
        ' 9104 is the server without role 9: the release and the list answer 403, and so does
        ' another server's record, while its own record at the last line answers 200.
        Dim token = s.TokenV2("9104", "4444", "91")
        Assert.Equal(HttpStatusCode.Forbidden, s.Send(New HttpMethod("PATCH"), "v2/releaseconcurrency", token).StatusCode)
        Assert.Equal(HttpStatusCode.Forbidden, s.Send(HttpMethod.Get, "v2/server", token).StatusCode)
        Assert.Equal(HttpStatusCode.Forbidden, s.Send(HttpMethod.Get, "v2/server/9101", token).StatusCode)
        Assert.Equal(HttpStatusCode.OK, s.Send(HttpMethod.Get, "v2/server/9104", token).StatusCode)
    End Sub
End Class
