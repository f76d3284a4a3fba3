Imports System.Data.SQLite
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports CalraRen
Imports Microsoft.Win32.TaskScheduler
Imports WebApi_Pdv_Cfg
Imports Xunit

' FrmCfg through its own buttons, on a settings folder of its own (Cfg\BDPdvCfg.json and
' Data\PdvData.db, created by the first "Leer Datos" as the web service creates them).
Public Class FrmCfgTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "WebApiPdvCfg.Tests." & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
    ' Closes the message boxes the form shows (e.g. "Tarea Creada Correctamente!!").
    Private WithEvents closer As New System.Windows.Forms.Timer With {.Interval = 200}

    Public Sub New()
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
            If TypeOf f IsNot FrmCfg Then f.Close()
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
End Class
