Imports System.IO
Imports System.Net.Http
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports IxmeLin.Tests

<CollectionDefinition("Sql")>
Public Class SqlCollection
    Implements ICollectionFixture(Of SqlFixture)
End Class

''' <summary>
''' The v2 tester's window against the service started through Startup with the SQL Server
''' stand-in and the seeds: its settings file names the service's v2 address, the seeded manager
''' 9103 (who may list the servers) at tablet terminal 91, and the seeded waiter and cashier.
''' </summary>
<Collection("Sql")>
Public Class FrmMainTests

    Private ReadOnly s As SqlFixture
    ' Where the tester keeps its settings (beside the running program, named after the tester).
    Private ReadOnly dat As String = GetType(TestPdvAPIv2.FrmMain).Assembly.GetType("TestPdvAPIv2.SubsVars").
        GetField("mStrDatFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing).ToString()

    Public Sub New(fixture As SqlFixture)
        s = fixture
    End Sub

    Private Shared Function C(Of T As Control)(frm As Form, name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Opens the window with the given password in its settings (no token yet) and presses Iniciar.</summary>
    Private Function Iniciar(password As String) As TestPdvAPIv2.FrmMain
        File.WriteAllLines(dat, {s.BaseUrl & "/v2", "9103", password, "", "", "", "9301", "9302", "91", ""})
        Dim frm As New TestPdvAPIv2.FrmMain
        frm.Show()
        Dim btn = C(Of Button)(frm, "BtnPrepData")
        btn.PerformClick()
        Pump(Function() btn.Enabled AndAlso btn.Text = "Iniciar")
        Return frm
    End Function

    Private Shared Function Log(frm As Form) As String
        Return String.Join(vbLf, C(Of ListBox)(frm, "LstResults").Items.Cast(Of Object))
    End Function

    ' Iniciar loads the v2 catalogues; Genera Cuenta builds a random account from them; Envia
    ' Cuenta posts it to v2/order (the server signed on at its terminal, as the till does first)
    ' and it lands in BDPdv with its lines.
    <Fact>
    Public Sub IniciarGeneraEnvia_OrderLandsInBDPdv()
        OnUi(Sub()
                 Dim answers = AnswerMessageBoxes()
                 Try
                     Using frm = Iniciar("3333")
                         Dim cbo = C(Of ComboBox)(frm, "CboTpoVta")
                         Assert.True(cbo.Items.Count = 3, Log(frm))
                         Assert.Equal({"COMEDOR", "PARA LLEVAR", "A DOMICILIO"}, cbo.Items.Cast(Of DataRowView).Select(Function(r) r("Des").ToString()))
                         Assert.Contains("Se recibieron 6 PLUs!!", Log(frm))
                         Assert.Contains("Se Recibieron 3 TiposIva!!", Log(frm))
                         Assert.True(Text.RegularExpressions.Regex.IsMatch(Log(frm), "Se Recibieron \d+ Empleados!!"), Log(frm))

                         C(Of CheckBox)(frm, "ChkRandomPlus").Checked = True
                         C(Of CheckBox)(frm, "ChkEmp").Checked = True
                         cbo.SelectedIndex = 1
                         C(Of Button)(frm, "BtnAdd").PerformClick()
                         ' The request viewer shows the order as it will be posted.
                         C(Of Button)(frm, "BtnRequest").PerformClick()
                         Dim req As JObject
                         Using viewer = Application.OpenForms.OfType(Of TestPdvAPIv2.FrmTxb).Single()
                             req = JObject.Parse(C(Of TextBox)(viewer, "TxbJSON").Text)
                         End Using
                         Dim plus = req("plus").Children(Of JObject).ToList()
                         Assert.InRange(plus.Count, 1, 10)
                         For Each p In plus
                             Assert.Contains(p("plu").ToString(), {"10001", "10002"})
                             Assert.Equal(p("cantidad").Value(Of Decimal) * p("unitario").Value(Of Decimal), p("subTotal").Value(Of Decimal))
                         Next
                         Dim subtotal = plus.Sum(Function(p) p("subTotal").Value(Of Decimal))
                         Assert.Equal(subtotal, req("subtotal").Value(Of Decimal))
                         Assert.Equal(plus.Sum(Function(p) p("iva").Value(Of Decimal)), req("iva").Value(Of Decimal))
                         Assert.Equal(subtotal.ToString("N2"), C(Of TextBox)(frm, "TxbSubTotal").Text)
                         Assert.Equal(2, req("tipoVenta").Value(Of Integer))

                         Dim token = s.TokenV2("9103", "3333", "91")
                         Assert.Equal(Net.HttpStatusCode.OK, s.Send(New HttpMethod("PATCH"), "v2/login", token).StatusCode)
                         Try
                             C(Of Button)(frm, "BtnSend").PerformClick()
                         Finally
                             s.Send(New HttpMethod("PATCH"), "v2/logoff", token)
                         End Try
                         Assert.Equal("201", C(Of TextBox)(frm, "TxbStatus").Text)
                         Assert.False(C(Of Button)(frm, "BtnSend").Enabled)
                         Dim folio = C(Of TextBox)(frm, "TxbFolio").Text
                         Dim id = CInt(s.Scalar("BDPdv", "SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Cta = '" & folio.PadLeft(6, "0"c) & "'"))
                         Assert.Equal("9301", s.Scalar("BDPdv", "SELECT PdvCta_Abr FROM PdvCta WHERE PdvCta_Con = " & id).ToString().Trim())
                         Assert.Equal(2, CInt(s.Scalar("BDPdv", "SELECT PdvCta_Tip FROM PdvCta WHERE PdvCta_Con = " & id)))
                         Assert.Equal(plus.Count, CInt(s.Scalar("BDPdv", "SELECT COUNT(*) FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
                         Assert.Equal(subtotal, CDec(s.Scalar("BDPdv", "SELECT SUM(PdvCdx_Sub) FROM PdvCdx WHERE PdvCdx_Ptr = " & id)))
                     End Using
                 Finally
                     answers.Stop()
                     File.Delete(dat)
                 End Try
             End Sub)
    End Sub

    ' A wrong password gets no token: the window shows the token answer and loads no catalogue.
    <Fact>
    Public Sub Iniciar_WrongPassword_ShowsTheTokenError()
        OnUi(Sub()
                 Dim answers = AnswerMessageBoxes()
                 Try
                     Using frm = Iniciar("wrong")
                         Assert.True(Log(frm).Contains("Token: 401 Unauthorized"), Log(frm))
                         Assert.Equal(0, C(Of ComboBox)(frm, "CboTpoVta").Items.Count)
                         Assert.False(C(Of Button)(frm, "BtnAdd").Enabled)
                     End Using
                 Finally
                     answers.Stop()
                     File.Delete(dat)
                 End Try
             End Sub)
    End Sub
End Class
