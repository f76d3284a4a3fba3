Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Starts the SQL Server stand-in on a free port with BDWeb, BDPdv and BDRfc_000999_2024 and the
''' seed/*.sql beside the tests, and saves the tools' settings in the registry as Reg_Class does:
''' the three servers at 127.0.0.1,PORT, licence 000999, year 2024, branch 000.
''' </summary>
Public Class SqlStandIn
    Implements IDisposable

    Public Const RfcLic As String = "000999", RfcAño As String = "2024"
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Server As String = "127.0.0.1," & Port
    Private ReadOnly dataDir As String = Path.Combine(Path.GetTempPath(), "codigoverificador-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly procs As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(dataDir)
        Dim rfc = Path.Combine(dataDir, "BDRfc.sql")
        Dim bd = $"BDRfc_{RfcLic}_{RfcAño}"
        File.WriteAllText(rfc, $"CREATE DATABASE {bd}{vbLf}GO{vbLf}USE {bd}{vbLf}GO{vbLf}" & File.ReadAllText(Path.Combine(Root, "db", "BDRfc.sql")))
        Dim scripts As New List(Of String) From {Path.Combine(Root, "db", "BDWeb.sql"), Path.Combine(Root, "db", "BDPdv.sql"), rfc}
        scripts.AddRange(Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed"), "*.sql").OrderBy(Function(f) f))
        Start(Port, Path.Combine(dataDir, "data"), scripts)

        CodigoVerificador.Vars.RegOp.read_regs()
        CodigoVerificador.Vars.mStrSqlBDWeb = Server
        CodigoVerificador.Vars.mStrSqlBDPdv = Server
        CodigoVerificador.Vars.mStrSqlBDRfc = Server
        CodigoVerificador.Vars.mStrRfcLic = RfcLic
        CodigoVerificador.Vars.mStrRfcAño = RfcAño
        CodigoVerificador.Vars.mStrSucursal = "000"
        CodigoVerificador.Vars.RegOp.save_regs()
    End Sub

    ''' <summary>
    ''' A till's day backup as 002 reads it: a zip holding bdpdv\BDPdv&lt;8 chars&gt;_Data.MDF and _Log.LDF,
    ''' the data file being the stand-in's database file of BDPdv built from db/BDPdv.sql and the seed.
    ''' </summary>
    Public Function BackupZip(name As String, seed As String) As String
        Dim dir = Path.Combine(dataDir, "bk-" & name)
        Dim p = Start(FreePort(), Path.Combine(dir, "data"), {Path.Combine(Root, "db", "BDPdv.sql"), seed})
        p.Kill()
        p.WaitForExit()
        Dim files = Path.Combine(dir, "files", "bdpdv")
        Directory.CreateDirectory(files)
        Dim db = "BDPdv" & name.Substring(2, 8)
        File.Copy(Path.Combine(dir, "data", "BDPdv.db"), Path.Combine(files, db & "_Data.MDF"))
        File.WriteAllBytes(Path.Combine(files, db & "_Log.LDF"), {})
        Dim zip = Path.Combine(dir, name & ".zip")
        ZipFile.CreateFromDirectory(Path.Combine(dir, "files"), zip)
        Return zip
    End Function

    ''' <summary>Starts the stand-in and waits until the scripts have run and it listens.</summary>
    Private Function Start(onPort As Integer, data As String, scripts As IEnumerable(Of String)) As Process
        Dim p = StartStandIn("sqlserver", $"--port {onPort} --data ""{data}""" & String.Concat(scripts.Select(Function(s) $" --init ""{s}""")), onPort)
        procs.Add(p)
        Return p
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In procs
            Try
                If Not p.HasExited Then p.Kill()
            Catch ex As Exception
            End Try
        Next
        Try
            Directory.Delete(dataDir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
