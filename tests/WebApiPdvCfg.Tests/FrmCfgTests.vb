Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports CalraRen
Imports Microsoft.Win32.TaskScheduler
Imports WebApi_Pdv_Cfg
Imports Xunit

' FrmCfg through its own buttons, on a settings folder of its own (Cfg\BDPdvCfg.json and
' Data\PdvData.db, created by the first "Leer Datos" as the web service creates them).
Public Class FrmCfgTests
    Implements IDisposable, IClassFixture(Of SqlStandIn)

    Private ReadOnly sql As SqlStandIn
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "WebApiPdvCfg.Tests." & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
    ' Answers the message boxes the form shows (e.g. "Tarea Creada Correctamente!!") with OK or
    ' Yes, keeping their text, and types tomcatUrl into the "URL Servicio Tomcat" input box.
    Private WithEvents closer As New System.Windows.Forms.Timer With {.Interval = 200}
    Private ReadOnly messages As New List(Of String)
    Private tomcatUrl As String

    Public Sub New(standIn As SqlStandIn)
        sql = standIn
        Vars.mPathDocsPdv = dir
        Vars.mPathCfgFile = dir & "Cfg" & Path.DirectorySeparatorChar & "BDPdvCfg.json"
        Vars.mStrSQLiteDataDBFile = dir & "Data" & Path.DirectorySeparatorChar & "PdvData.db"
        Vars.mStrSQLiteDataDBConnString = "Data Source=" & Vars.mStrSQLiteDataDBFile & ";Version=3;New=False;Compress=True;"
        closer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Dispose()
        Try
            Directory.Delete(dir, True)
        Catch
        End Try
    End Sub

    Private Sub closer_Tick(sender As Object, e As EventArgs) Handles closer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf f Is FrmCfg Then Continue For
            ' Mono's message box keeps its text in this field and adds its buttons once shown.
            Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim answer = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Yes" OrElse b.Text = "OK")
            If answer Is Nothing Then
                If text Is Nothing Then f.Close()
                Continue For
            End If
            If text IsNot Nothing Then messages.Add(CStr(text.GetValue(f)))
            For Each t In f.Controls.OfType(Of TextBox)
                t.Text = tomcatUrl
            Next
            answer.PerformClick()
        Next
    End Sub

    Private Shared Function Ctl(Of T As Control)(frm As Form, name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    ' Runs the form's message loop until cond holds (the handlers are Async).
    Private Shared Sub WaitFor(cond As Func(Of Boolean))
        Dim until = Date.Now.AddSeconds(20)
        Do Until cond() OrElse Date.Now > until
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Assert.True(cond())
    End Sub

    Private Shared Function OpenAndRead() As FrmCfg
        Dim frm As New FrmCfg
        frm.Show()
        Ctl(Of Button)(frm, "BtnReadData").PerformClick()
        WaitFor(Function() Ctl(Of Button)(frm, "BtnSaveData").Enabled)
        Return frm
    End Function

    Private Function Query(sql As String) As Object
        Using cnn As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            cnn.Open()
            Using cmd As New SQLiteCommand(sql, cnn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Leer Datos, change two settings, Grabar Datos: the SQLite row and BDPdvCfg.json hold them,
    ' the web service's reader and a new read of the form see them.
    <Fact>
    Public Sub ReadChangeSaveReadBack()
        Using frm = OpenAndRead()
            Ctl(Of TextBox)(frm, "TxbCaj").Text = "2071"
            Ctl(Of TextBox)(frm, "TxbPdvSvr").Text = "127.0.0.1,14330"
            Ctl(Of Button)(frm, "BtnSaveData").PerformClick()
            WaitFor(Function() frm.LblMsg.Text.Contains("Datos Actualizados"))
        End Using

        Assert.Equal("2071", Query("SELECT caj FROM WebAPI_Pdv_Prm WHERE suc = 0"))
        Assert.Contains("""pdvsqlserver"": ""127.0.0.1,14330""", File.ReadAllText(Vars.mPathCfgFile))
        Vars.mStrPdvCajero = Nothing
        Vars.mStrPdvSvrSQL = Nothing
        Assert.True(SubsFunc_Generic.ReadBackEndCFGJSONFILE())
        Assert.Equal("2071", Vars.mStrPdvCajero)
        Assert.Equal("127.0.0.1,14330", Vars.mStrPdvSvrSQL)

        Using frm = OpenAndRead()
            Assert.Equal("2071", Ctl(Of TextBox)(frm, "TxbCaj").Text)
            Assert.Equal("127.0.0.1,14330", Ctl(Of TextBox)(frm, "TxbPdvSvr").Text)
        End Using

        ' With the file gone, the reader writes it anew and its connection uses the server it wrote.
        File.Delete(Vars.mPathCfgFile)
        Vars.mStrPdvSvrSQL = Nothing
        SubsFunc_Generic.ReadBackEndCFGJSONFILE()
        Assert.StartsWith("Server=" & Dns.GetHostName & "\SQLExpress,1433;", Vars.mStrBDPdvConn)
    End Sub

    ' Sucursales tab (shown when reports do not take branches from BDPdv): Añadir, edit and
    ' Grabar, Borrar.
    <Fact>
    Public Sub AddEditDeleteBranch()
        OpenAndRead().Dispose()
        Query("UPDATE WebAPI_Pdv_Prm SET ReportsSucBDPdv = 0 WHERE suc = 0")
        Using frm = OpenAndRead()
            frm.TabControl1.SelectedTab = frm.TabPage7
            Dim grid = frm.DGVSucursales
            frm.BtnAddSuc.PerformClick()
            WaitFor(Function() grid.Rows.Count = 1)

            grid.Rows(0).Selected = True
            grid.Rows(0).Cells("descripcion").Value = "Centro"
            grid.Rows(0).Cells("url").Value = "http://127.0.0.1:8090"
            frm.BtnModSuc.PerformClick()
            WaitFor(Function() CStr(Query("SELECT count(*) FROM sucursales WHERE descripcion = 'Centro'")) = "1")
            Assert.Equal("001", Query("SELECT sucursal FROM sucursales"))

            WaitFor(Function() grid.Rows.Count = 1 AndAlso CStr(grid.Rows(0).Cells("descripcion").Value) = "Centro")
            grid.Rows(0).Selected = True
            frm.BtnDelSuc.PerformClick()
            WaitFor(Function() grid.Rows.Count = 0)
            Assert.Equal(0L, Query("SELECT count(*) FROM sucursales"))
        End Using
    End Sub

    ' Crear Tarea registers "VtaxSuc" repeating every NUpDw minutes.
    <Fact>
    Public Sub CreateTask()
        Using frm = OpenAndRead()
            frm.TabControl1.SelectedTab = frm.TabPage5
            frm.NUpDw.Value = 15
            frm.BtnCrear.PerformClick()
            Assert.Equal("Tarea Creada Correctamente!!", frm.LblMsg.Text)
            Assert.Contains("15 minutes", frm.TxbTask.Text)
        End Using
        Using ts As New TaskService()
            Dim task = ts.RootFolder.Tasks.Single(Function(t) t.Name = "VtaxSuc")
            Assert.Equal(TimeSpan.FromMinutes(15), task.Definition.Triggers(0).Repetition.Interval)
        End Using
    End Sub

    ' Verificar BDApp: on a server without BDApp the user agrees to create it, and the default user
    ' is then found; a second check finds the database and only verifies it.
    <Fact>
    Public Sub BDAppCheck_AbsentThenPresent()
        Using frm = OpenAndRead()
            Ctl(Of TextBox)(frm, "TxbBDAppCer").Text = sql.Server
            Ctl(Of Button)(frm, "BtnSaveData").PerformClick()
            WaitFor(Function() Vars.mStrAppSvrSQL = sql.Server AndAlso Vars.mStrBDAppConn.Contains(sql.Server))
            Assert.False(SubsFunc_Generic.CheckDatabaseExists(sql.Server, "BDApp"))

            frm.TabControl1.SelectedTab = frm.TabPage3
            frm.BtnBDAppCer.PerformClick()
            WaitFor(Function() messages.Contains("BDApp en instancia, se encuentra usuario por defecto."))
            Assert.Contains("Base de datos creada correctamente.", messages)
            Assert.True(SubsFunc_Generic.CheckDatabaseExists(sql.Server, "BDApp"))

            messages.Clear()
            frm.BtnBDAppCer.PerformClick()
            WaitFor(Function() messages.Contains("BDApp en instancia, se encuentra usuario por defecto."))
            Assert.Equal(1, messages.Count)
        End Using
    End Sub

    ' Verificar Servicio FRC: asks for the service URL once, then GETs /api/test, or
    ' /api/testdb/{id} when "Usuario" is checked; a local listener stands in for the service.
    <Fact>
    Public Sub VerifyFrcService()
        tomcatUrl = "http://127.0.0.1:" & FreePort()
        Dim paths As New List(Of String)
        Using listener As New HttpListener()
            listener.Prefixes.Add(tomcatUrl & "/")
            listener.Start()
            Dim serve As New Thread(Sub()
                                        Try
                                            Do
                                                Dim ctx = listener.GetContext()
                                                paths.Add(ctx.Request.Url.AbsolutePath)
                                                Dim body = Text.Encoding.UTF8.GetBytes("{""status"":""UP""}")
                                                ctx.Response.ContentType = "application/json"
                                                ctx.Response.OutputStream.Write(body, 0, body.Length)
                                                ctx.Response.Close()
                                            Loop
                                        Catch ex As Exception
                                        End Try
                                    End Sub) With {.IsBackground = True}
            serve.Start()
            Using frm = OpenAndRead()
                frm.TabControl1.SelectedTab = frm.TabPage3
                frm.BtnTomcatCer.PerformClick()
                frm.ChkUsuario_Rec.Checked = True
                Ctl(Of TextBox)(frm, "TxbUserId").Text = "7"
                frm.BtnTomcatCer.PerformClick()
            End Using
        End Using
        Assert.Equal({"/api/test", "/api/testdb/7"}, paths)
        Assert.Equal(2, messages.Where(Function(m) m.StartsWith("Servicio esta ejecutandose correctamente.") AndAlso m.Contains("UP")).Count)
    End Sub
End Class
