Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq
Imports Xunit

' Init's set-up run: Init.exe's entry point (MainInit.Main) runs in an application domain whose
' folder is a fresh copy of the program's files, as a new process would. The documents root that
' the back-end library keeps on the system drive is pointed at a fresh folder first; the
' shortcut goes where the program puts it.
Public Class MainInitTests
    Implements IDisposable

    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "Init.Tests." & Guid.NewGuid.ToString("N")) & "/"
    Private ReadOnly app As String = root & "app/"
    Private ReadOnly docs As String = root & "docs/SierraDocs/WebApi_Pdv/"
    Private ReadOnly lnk As String = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraWebApi/WebApi_Pdv_Cfg.lnk"

    Public Sub New()
        Directory.CreateDirectory(app)
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(f, app & Path.GetFileName(f))
        Next
        If File.Exists(lnk) Then File.Delete(lnk)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(root, True)
        If File.Exists(lnk) Then File.Delete(lnk)
    End Sub

    Private Sub RunInit()
        Dim domain = AppDomain.CreateDomain("Init", Nothing, New AppDomainSetup With {.ApplicationBase = app, .ConfigurationFile = app & "Init.exe.config"})
        Try
            CType(domain.CreateInstanceAndUnwrap(GetType(InitRun).Assembly.FullName, GetType(InitRun).FullName), InitRun).Run(root & "docs/")
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Shared Function Scalar(dbFile As String, sql As String) As Object
        Using cnx As New SQLiteConnection("Data Source=" & dbFile & ";Version=3;New=False;")
            cnx.Open()
            Using cmd As New SQLiteCommand(sql, cnx)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Sub Execute(dbFile As String, sql As String)
        Using cnx As New SQLiteConnection("Data Source=" & dbFile & ";Version=3;New=False;")
            cnx.Open()
            Using cmd As New SQLiteCommand(sql, cnx)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' A fresh folder: the settings file with its defaults, the data store with its tables and
    ' parameter row, the report and invoice layouts, the users store and the shortcut.
    <Fact>
    Public Sub FreshFolder_CreatesTheSetUp()
        RunInit()

        Dim cfg = JObject.Parse(File.ReadAllText(docs & "Cfg/BDPdvCfg.json"))
        Assert.Equal(Dns.GetHostName & "\SQLExpress,1433", cfg("pdvsqlserver").ToString)
        Assert.Equal("000999", cfg("licencia").ToString)

        Assert.Equal("000999", Scalar(docs & "Data/PdvData.db", "SELECT license FROM WebAPI_Pdv_Prm WHERE suc = 0"))
        For Each table In {"ordersRequest", "sucursales", "cardex", "c_UsoCFDI", "c_RegimenFiscal"}
            Assert.Equal(1L, Scalar(docs & "Data/PdvData.db", "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = '" & table & "'"))
        Next

        For Each rpt In {"01", "04", "05", "10", "14", "16", "17", "26", "27", "98"}
            Assert.True(File.Exists(docs & "Reps/Rpt/" & rpt & ".rpt"), rpt)
        Next
        For Each rpt In {"Factura40", "Factura40E", "Factura40-Resico"}
            Assert.True(File.Exists(docs & "Rfc/Rpt/" & rpt & ".rpt"), rpt)
        Next
        For Each folder In {"Rfc/Base/xslt", "Rfc/Cer", "Rfc/Docs", "Logs"}
            Assert.True(Directory.Exists(docs & folder), folder)
        Next
        Assert.Empty(Directory.GetFileSystemEntries(docs & "Rfc/TEMP"))

        For Each table In {"users", "swagger", "params", "tokens", "validations", "cardex_swagger"}
            Assert.Equal(1L, Scalar(app & "Data/ApiUsers.db", "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = '" & table & "'"))
        Next
        Assert.Equal(1L, Scalar(app & "Data/ApiUsers.db", "SELECT COUNT(*) FROM params WHERE id = 1"))

        Dim shortcut = File.ReadAllText(lnk)
        Assert.Contains("TargetPath=C:\inetpub\wwwroot\api\bin\WebApi_Pdv_Cfg.exe" & vbCrLf, shortcut)
        Assert.Contains("IconLocation=C:\inetpub\wwwroot\api\bin\WebApi_Pdv_Cfg.exe, 0" & vbCrLf, shortcut)
    End Sub

    ' A second run over an existing set-up keeps the settings, the data, the invoice layouts, the
    ' users and the shortcut, and puts the report layouts back from reps.zip.
    <Fact>
    Public Sub SecondRun_KeepsTheSetUp()
        RunInit()
        File.WriteAllText(docs & "Cfg/BDPdvCfg.json", File.ReadAllText(docs & "Cfg/BDPdvCfg.json").Replace("""000999""", """123456"""))
        Execute(docs & "Data/PdvData.db", "UPDATE WebAPI_Pdv_Prm SET license = '123456' WHERE suc = 0")
        Execute(app & "Data/ApiUsers.db", "INSERT INTO users (username) VALUES ('cajero1')")
        File.WriteAllText(docs & "Rfc/Rpt/Factura40.rpt", "own layout")
        File.WriteAllText(docs & "Reps/Rpt/01.rpt", "old layout")
        File.WriteAllText(lnk, "own shortcut")

        RunInit()

        Assert.Equal("123456", JObject.Parse(File.ReadAllText(docs & "Cfg/BDPdvCfg.json"))("licencia").ToString)
        Assert.Equal("123456", Scalar(docs & "Data/PdvData.db", "SELECT license FROM WebAPI_Pdv_Prm WHERE suc = 0"))
        Assert.Equal(1L, Scalar(docs & "Data/PdvData.db", "SELECT COUNT(*) FROM WebAPI_Pdv_Prm"))
        Assert.Equal(1L, Scalar(app & "Data/ApiUsers.db", "SELECT COUNT(*) FROM users WHERE username = 'cajero1'"))
        Assert.Equal("own layout", File.ReadAllText(docs & "Rfc/Rpt/Factura40.rpt"))
        Assert.NotEqual("old layout", File.ReadAllText(docs & "Reps/Rpt/01.rpt"))
        Assert.Equal("own shortcut", File.ReadAllText(lnk))
    End Sub
End Class

' Runs inside the test's application domain for Init: points the documents root at the given
' folder, then starts Init.exe as its entry point.
Public Class InitRun
    Inherits MarshalByRefObject

    Public Sub Run(docsRoot As String)
        CalraRen.Vars.mPathDocs = docsRoot & "SierraDocs\"
        CalraRen.Vars.mPathDocsPdv = CalraRen.Vars.mPathDocs & "WebApi_Pdv\"
        CalraRen.Vars.mPathCfgFile = CalraRen.Vars.mPathDocsPdv & "Cfg\BDPdvCfg.json"
        CalraRen.Vars.mStrSQLiteDataDBFile = CalraRen.Vars.mPathDocsPdv & "Data\PdvData.db"
        CalraRen.Vars.mStrSQLiteDataDBConnString = "Data Source=" & CalraRen.Vars.mStrSQLiteDataDBFile & ";Version=3;New=False;Compress=True;"
        AppDomain.CurrentDomain.ExecuteAssembly(AppDomain.CurrentDomain.BaseDirectory & "Init.exe")
    End Sub
End Class
