Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Http
Imports System.Threading
Imports System.Windows.Forms
Imports MelviDex
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' Starts the SQL Server and Rappi stand-ins on free ports and points MelviDex's settings at them:
''' the SQLite parameters row names the SQL Server, and BDDel's Demo domain and Development sign-in
''' name the Rappi stand-in.
''' </summary>
Public Class StandIns
    Implements IDisposable

    Public ReadOnly SqlPort As Integer = FreePort()
    Public ReadOnly RappiPort As Integer = FreePort()
    Public ReadOnly RappiUrl As String
    Private ReadOnly procs As New List(Of Process)
    Private ReadOnly dataDir As String = Path.Combine(Path.GetTempPath(), "melvidex-tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dataDir)
        procs.Add(StartStandIn("sqlserver", $"--port {SqlPort} --data {dataDir}", SqlPort))
        procs.Add(StartStandIn("rappi", $"--port {RappiPort} --client cli-900:secret-900", RappiPort))
        RappiUrl = $"http://127.0.0.1:{RappiPort}"

        ' The start-up as FrmAppServer leaves it: the SQL Server name in the SQLite parameters.
        Assert.True(CreateSQLiteDb())
        Assert.True(SaveAppServerSQLite($"127.0.0.1,{SqlPort}"))
    End Sub

    ''' <summary>Points BDDel's Demo country and Development sign-in at the Rappi stand-in.</summary>
    Public Sub PointRappiDomains()
        Using cn As New SqlConnection(mStrBDDelConn)
            cn.Open()
            Using cmd As New SqlCommand("UPDATE rappiDomains SET domainURL = @url WHERE country = 'Demo'; UPDATE rappiAuthDomains SET authURL = @auth WHERE authType = 'Development';", cn)
                cmd.Parameters.AddWithValue("@url", RappiUrl)
                cmd.Parameters.AddWithValue("@auth", RappiUrl & "/oauth/token")
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In procs
            Try
                p.Kill()
            Catch ex As Exception
            End Try
        Next
        Try
            Directory.Delete(dataDir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

Public Class FrmRappiTests
    Implements IClassFixture(Of StandIns)

    Private ReadOnly s As StandIns
    Private Shared messages As New List(Of String)

    Public Sub New(standIns As StandIns)
        s = standIns
    End Sub

    ''' <summary>Runs the message loop until the condition holds (Async Sub handlers end there).</summary>
    Private Shared Sub Pump(cond As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim until = Date.Now.AddSeconds(seconds)
        While Not cond()
            If Date.Now > until Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Answers the program's message boxes as a user would, keeping their text.</summary>
    Private Shared Function CloseMessageBoxes() As Windows.Forms.Timer
        Dim t As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.GetType().Name.Contains("MessageBox") Then
                                       messages.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>Waits for the program's own async work while running the message loop.</summary>
    Private Shared Function Run(Of T)(work As Task(Of T)) As T
        Pump(Function() work.IsCompleted)
        Return work.Result
    End Function

    Private Shared Function Ctl(frm As Form, name As String) As Control
        Return frm.Controls.Find(name, True)(0)
    End Function

    Private Shared Function Scalar(sql As String) As Object
        Using cn As New SqlConnection(mStrBDDelConn)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>The webhooks the Rappi stand-in holds, as its API lists them to the test client.</summary>
    Private Function RappiWebhooks() As IEnumerable(Of JToken)
        Using http As New HttpClient()
            Dim tok = JObject.Parse(http.PostAsync(s.RappiUrl & "/oauth/token", New FormUrlEncodedContent(New Dictionary(Of String, String) From {
                {"grant_type", "client_credentials"}, {"client_id", "cli-900"}, {"client_secret", "secret-900"}})).Result.Content.ReadAsStringAsync().Result)
            Dim req As New HttpRequestMessage(HttpMethod.Get, s.RappiUrl & "/api/v2/restaurants-integrations-public-api/webhook")
            req.Headers.Add("x-authorization", "bearer " & tok("access_token").ToString())
            Return JArray.Parse(http.SendAsync(req).Result.Content.ReadAsStringAsync().Result).Children()
        End Using
    End Function

    Private Sub StartUp()
        Assert.True(Run(ReadCfg(True)) OrElse dtRappiDomains.Rows.Count > 0)
        s.PointRappiDomains()
    End Sub

    Private Sub AddStore(storeId As Long, secret As String)
        Using frm As New FrmCfg
            frm.Show()
            Ctl(frm, "TxbStoreId").Text = storeId.ToString()
            Ctl(frm, "TxbName").Text = "Tienda " & storeId
            Ctl(frm, "TxbClientId").Text = "cli-900"
            Ctl(frm, "TxbClientSecret").Text = secret
            Ctl(frm, "TxbAudience").Text = "rappi"
            Ctl(frm, "TxbPdvServer").Text = "127.0.0.1," & s.SqlPort
            Assert.True(Run(frm.SaveStore()))
        End Using
        ' The token that GetNewToken keeps is per store; a new secret needs a new token.
        Scalar("UPDATE rappiStores SET rappiAccessTokenExpirationDate = NULL WHERE storeId = " & storeId)
        Run(ReadCfg(False))
        mRappiURL = "5" : mRappiAuth = "0"
    End Sub

    ' Start-up (ReadCfg): BDDel is created on the SQL Server with its tables and seeded domains.
    <Fact>
    Public Sub StartUp_CreatesBDDel()
        StartUp()
        Assert.True(Run(CheckDatabaseExists(mStrDelSvrSQL, "BDDel")))
        Assert.Equal(10, dtRappiDomains.Rows.Count)
        Assert.Equal(2, dtRappiAuthDomains.Rows.Count)
    End Sub

    ' Stores, menus, categories: each is saved by its form and read back from BDDel.
    <Fact>
    Public Sub StoreMenuAndCategory_AreSavedInBDDel()
        StartUp()
        AddStore(900, "secret-900")
        Assert.Contains(dtRappiSuc.Rows.Cast(Of DataRow), Function(r) CLng(r("storeId")) = 900 AndAlso r("name").ToString() = "Tienda 900")

        mStoreId = 900 : mStoreName = "Tienda 900" : mIntCurSuc = 900
        Using frm As New FrmMenus
            frm.Show()
            frm.TxbMenuName.Text = "Menu prueba"
            frm.BtnAdd.PerformClick()
            Pump(Function() mRappiMenuName = "Menu prueba")
        End Using
        Assert.True(mRappiMenuId > 0)
        Assert.Equal("Menu prueba", Scalar("SELECT menuName FROM rappiMenus WHERE id = " & mRappiMenuId))

        Using frm As New FrmCat
            frm.Show()
            frm.TxbCatId.Text = ""
            frm.TxbRappiId.Text = "77"
            frm.TxbCatName.Text = "Bebidas"
            frm.BtnAdd.PerformClick()
            Pump(Function() dtRappiMenuCategory.Rows.Cast(Of DataRow).Any(Function(r) r("name").ToString() = "Bebidas"))
        End Using
        Assert.Equal(77, CInt(Scalar("SELECT rappiId FROM rappiMenusCategories WHERE name = 'Bebidas'")))
    End Sub

    ' Menu editing: a category stored at position 3 is chosen, then two products sent from FrmPlus
    ' become two items of the menu JSON that "Salvar Menu" shows, in that category at its position.
    <Fact>
    Public Sub TwoProducts_MakeTheMenuJSON()
        StartUp()
        Using cat As New FrmCat
            cat.Show()
            cat.TxbCatId.Text = ""
            cat.TxbRappiId.Text = "78"
            cat.TxbCatName.Text = "Postres"
            cat.NCatSortingPosition.Value = 3
            cat.BtnAdd.PerformClick()
            ' The categories are read back and indexed by Rappi id before FrmRappi looks one up.
            Pump(Function() idxRappiMenuCategory IsNot Nothing AndAlso idxRappiMenuCategory.Values.Any(Function(r) r("name").ToString() = "Postres"))
        End Using
        Using frm As New FrmRappi
            frm.InitLoad()
            frm.cboCategory.SelectedValue = 78
            frm.CboTablaPrecio.SelectedIndex = 1
            lstPdvPluData = New List(Of PluTransferData) From {
                New PluTransferData With {.plu = "10001", .nomL = "Cafe americano", .precio1 = 30D, .precio2 = 35D},
                New PluTransferData With {.plu = "10002", .nomL = "Te verde", .precio1 = 25D, .precio2 = 28D}}
            frm.FillPluData()
        End Using
        Dim items = JObject.Parse(mStrMenuJSON)("items")
        Assert.Equal(2, items.Count())
        Assert.Equal("10001", items(0)("sku").ToString())
        Assert.Equal(35D, CDec(items(0)("price")))
        Assert.Equal("Te verde", items(1)("name").ToString())
        Assert.Equal("78", items(0)("category")("id").ToString())
        Assert.Equal(3, CInt(items(0)("category")("sortingPosition")))
        Using box As New FrmTxtBox
            box.Show()
            Assert.Equal(mStrMenuJSON, box.TxbJSON.Text)
        End Using
    End Sub

    ' Webhooks: create one for NEW_ORDER and one for STORE_CONNECTIVITY, then change the latter's
    ' URL; the Rappi stand-in holds it, its row in rappiStoresWebhooks agrees and the NEW_ORDER
    ' row stays as it was.
    <Fact>
    Public Sub Webhook_CreateAndChangeUrl()
        StartUp()
        AddStore(901, "secret-900")
        mStoreIdWebhook = 901
        Dim newOrder = "SELECT url + ' ' + secretKey FROM rappiStoresWebhooks WHERE storeId = 901 AND eventId = 0"
        Dim before As Object = Nothing
        messages.Clear()
        Dim timer = CloseMessageBoxes()
        Try
            Using frm As New FrmWebHook
                frm.Show()
                Pump(Function() frm.Text.StartsWith("Rappi WebHook") AndAlso dtRappiWebhooks.Columns.Contains("secretKey"))
                ' The create sends the URL box's text, as typed by the user. Each action ends once its
                ' message has been answered, so none is left open for the next one.
                For Each ev In {0, 6}
                    Dim shown = messages.Count
                    Ctl(frm, "TxbURL").Text = "http://127.0.0.1:9/api/rappi/webhook/" & ev
                    frm.PostWebhookToRappi(901, "http://127.0.0.1:9/api/rappi/webhook/" & ev, ev)
                    Pump(Function() messages.Count > shown AndAlso dtRappiWebhooks.Select("storeId = 901 AND eventId = " & ev).Length > 0 AndAlso
                             dtRappiWebhooks.Select("storeId = 901 AND eventId = " & ev)(0)("secretKey").ToString() <> "" AndAlso
                             Scalar(newOrder) IsNot Nothing)
                Next
                before = Scalar(newOrder)
                frm.PutURLToRappi(901, "http://127.0.0.1:9/api/rappi/webhook/v2/6", 6)
                Pump(Function() messages.Count = 3 AndAlso dtRappiWebhooks.Select("storeId = 901 AND eventId = 6 AND url = 'http://127.0.0.1:9/api/rappi/webhook/v2/6'").Length > 0)
            End Using
        Finally
            timer.Stop()
        End Try
        Assert.Equal("http://127.0.0.1:9/api/rappi/webhook/v2/6", Scalar("SELECT url FROM rappiStoresWebhooks WHERE storeId = 901 AND eventId = 6"))
        Assert.Equal(before, Scalar(newOrder))

        Dim st = RappiWebhooks().First(Function(h) h("event").ToString() = "STORE_CONNECTIVITY")("stores").Children().First(Function(x) x("store_id").ToString() = "901")
        Assert.Equal("http://127.0.0.1:9/api/rappi/webhook/v2/6", st("url").ToString())
    End Sub

    ' Webhooks: reset the secret of a PING webhook, switch it off, then remove the store from it;
    ' rappiStoresWebhooks follows each answer of the Rappi stand-in.
    <Fact>
    Public Sub Webhook_ResetSecretChangeStatusAndRemoveStore()
        StartUp()
        AddStore(903, "secret-900")
        mStoreIdWebhook = 903
        Dim hook = "SELECT {0} FROM rappiStoresWebhooks WHERE storeId = 903 AND eventId = 5"
        messages.Clear()
        Dim timer = CloseMessageBoxes()
        Try
            Using frm As New FrmWebHook
                frm.Show()
                Pump(Function() frm.Text.StartsWith("Rappi WebHook") AndAlso dtRappiWebhooks.Columns.Contains("secretKey"))
                ' The create writes the row, shows its message, writes the row again and reloads
                ' the table; the reset starts after that reload.
                Dim bs = bsRappiWebhooks
                Ctl(frm, "TxbURL").Text = "http://127.0.0.1:9/api/rappi/webhook/ping"
                frm.PostWebhookToRappi(903, "http://127.0.0.1:9/api/rappi/webhook/ping", 5)
                Pump(Function() messages.Count = 1 AndAlso bsRappiWebhooks IsNot bs AndAlso bsRappiWebhooks.DataSource Is dtRappiWebhooks)
                Dim secret = Convert.ToString(Scalar(String.Format(hook, "secretKey")))
                Assert.NotEqual("", secret)

                frm.PutResetSecretKey(903, 5)
                Pump(Function() messages.Count = 2 AndAlso Convert.ToString(Scalar(String.Format(hook, "secretKey"))) <> secret)
                ' The store has no NEW_ORDER webhook, and the reset makes none.
                Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM rappiStoresWebhooks WHERE storeId = 903 AND eventId = 0")))

                frm.PutChangeStatus(903, 5, "ENABLE")
                Pump(Function() Convert.ToString(Scalar(String.Format(hook, "state"))) = "DISABLE")

                frm.ChkDelRappi.Checked = True
                frm.DeleteWebhookFromRappi(903, 5)
                Pump(Function() CInt(Scalar(String.Format(hook, "COUNT(*)"))) = 0)
            End Using
        Finally
            timer.Stop()
        End Try

        Assert.DoesNotContain(RappiWebhooks(), Function(h) h("event").ToString() = "PING" AndAlso h("stores").Children().Any(Function(x) x("store_id").ToString() = "903"))
    End Sub

    ' A store whose secret the Rappi sign-in refuses gets no token, and the create reports Rappi's
    ' answer instead of storing a webhook.
    <Fact>
    Public Sub BadCredentials_TakeTheErrorPath()
        StartUp()
        AddStore(902, "wrong-secret")
        mStoreIdWebhook = 902
        messages.Clear()
        Dim timer = CloseMessageBoxes()
        Try
            Using frm As New FrmWebHook
                frm.Show()
                Pump(Function() frm.Text.StartsWith("Rappi WebHook") AndAlso dtRappiWebhooks.Columns.Contains("secretKey"))
                frm.PostWebhookToRappi(902, "http://127.0.0.1:9/api/rappi/webhook/new-order", 0)
                Pump(Function() messages.Count > 0)
            End Using
        Finally
            timer.Stop()
        End Try
        Assert.NotEmpty(messages)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM rappiStoresWebhooks WHERE storeId = 902")))
    End Sub
End Class
