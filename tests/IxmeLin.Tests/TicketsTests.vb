Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The ticket lookup tickets/{folio} over HTTP through Startup: today's notes from BDPdv (rows of
''' seed/tickets.sql), an earlier day's from its backup BK&lt;yyyyMMdd&gt;.zip restored as
''' BDPdv&lt;yyyyMMdd&gt;_MP, and the number's check digit.
''' </summary>
<Collection("Sql")>
Public Class TicketsTests

    Private ReadOnly s As SqlFixture

    Public Sub New(fixture As SqlFixture)
        s = fixture
        CalraRen.Vars.mStrSierraBDBakPath = s.DocsRoot & "SierraBDBak\Pdv\"
    End Sub

    ''' <summary>A ticket number as 001 prints it: branch, folio, MMddyy and the check digit.</summary>
    Private Shared Function Number(branch As String, folio As Integer, day As Date) As String
        Dim digits = folio.ToString("000000") & day.ToString("MMddyy")
        Return branch & digits & CalraRen.Rfc_Facturar.ChecksumEAN13(digits)
    End Function

    Private Function GetTicket(number As String) As JObject
        Dim resp = s.Send(HttpMethod.Get, "tickets/" & number, s.Token())
        Dim text = resp.Content.ReadAsStringAsync().Result
        Assert.True(resp.StatusCode = HttpStatusCode.OK, number & ": " & CInt(resp.StatusCode) & " " & text)
        Return JObject.Parse(text)
    End Function

    ''' <summary>
    ''' The day's backup as the till leaves it: a stand-in of its own loads db/BDPdv.sql and the
    ''' day's rows (seed/backup/BDPdv&lt;yyyyMMdd&gt;.sql) into its file, which is zipped as the
    ''' database's data file bdpdv\BDPdv&lt;yyyyMMdd&gt;_Data.MDF with its log file.
    ''' </summary>
    Private Sub MakeBackup(day As Date)
        Dim d = day.ToString("yyyyMMdd")
        Dim root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
        Dim seed = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "seed", "backup", $"BDPdv{d}.sql"))
        Dim dll = Path.Combine(root, "stubs", "sqlserver", "bin", "Debug", "net10.0", "sqlserver.dll")
        Dim work = s.DocsRoot & "bk" & d & "/"
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Using p = Process.Start(New ProcessStartInfo("dotnet", $"""{dll}"" --port {port} --data ""{work}sql"" --init ""{root}/db/BDPdv.sql"" --init ""{seed}""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
            ' It says it listens once the scripts are loaded.
            Dim line = p.StandardOutput.ReadLine()
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
            Assert.StartsWith("SQL Server stand-in listening", If(line, ""))
        End Using
        Directory.CreateDirectory(work & "zip/bdpdv")
        File.Copy(work & "sql/BDPdv.db", work & $"zip/bdpdv/BDPdv{d}_Data.MDF")
        File.WriteAllBytes(work & $"zip/bdpdv/BDPdv{d}_Log.LDF", New Byte() {})
        Dim bak = s.DocsRoot & $"SierraBDBak/Pdv/{day.Year}/"
        Directory.CreateDirectory(bak)
        Using z = Process.Start(New ProcessStartInfo("7za", $"a -tzip ""{bak}BK{d}.zip"" bdpdv") With {
            .UseShellExecute = False, .WorkingDirectory = work & "zip", .RedirectStandardOutput = True})
            z.StandardOutput.ReadToEnd()
            z.WaitForExit()
            Assert.Equal(0, z.ExitCode)
        End Using
    End Sub

    ' Today's note from BDPdv: its two products (the voided one left out), the cash payment, the
    ' customer and the amounts.
    <Fact>
    Public Sub Today_AnswersTheNoteFromBDPdv()
        Dim rs = GetTicket(Number("101", 912001, Date.Today))
        Assert.Equal("200", rs("code").ToString())
        Assert.Equal(1, rs("count").Value(Of Integer))
        Dim t = rs("ticket")(0)
        Assert.Equal("912001", t("folio").ToString())
        Assert.Equal("SUCURSAL CENTRO", t("sucursal").ToString())
        Assert.Equal("T01", t("mesero").ToString())
        Assert.Equal("T02", t("cajero").ToString())
        Assert.Equal(140.9D, t("subTotal").Value(Of Decimal))
        Assert.Equal(22.54D, t("iva").Value(Of Decimal))
        Assert.Equal(163.44D, t("total").Value(Of Decimal))
        Assert.Equal(36.56D, t("cambio").Value(Of Decimal))
        Dim plus = CType(t("plus"), JArray)
        Assert.Equal({"10001", "20001"}, plus.Select(Function(p) p("plu").ToString()).ToArray())
        Assert.Equal(2D, plus(0)("cantidad").Value(Of Decimal))
        Assert.Equal(51D, plus(0)("subTotal").Value(Of Decimal))
        Assert.Equal(89.9D, plus(1)("unitario").Value(Of Decimal))
        Assert.Equal("91001", t("pagos")(0)("plu").ToString())
        Assert.Equal(200D, t("pagos")(0)("unitario").Value(Of Decimal))
        Assert.Equal("ANA LOPEZ RUIZ", t("cliente")(0)("nombre").ToString())
    End Sub

    ' An earlier day's note comes from that day's backup, restored as BDPdv20240315_MP.
    <Fact>
    Public Sub PastDay_IsReadFromItsRestoredBackup()
        MakeBackup(New Date(2024, 3, 15))
        Dim rs = GetTicket(Number("101", 912002, New Date(2024, 3, 15)))
        Assert.Equal("200", rs("code").ToString())
        Dim t = rs("ticket")(0)
        Assert.Equal("000417", t("cuenta").ToString())
        Assert.Equal("2024-03-15 20:10", t("fecha").ToString())
        Assert.Equal(133.9D, t("subTotal").Value(Of Decimal))
        Assert.Equal(156.88D, t("total").Value(Of Decimal))
        Assert.Equal(17.25D, t("tipoCambio").Value(Of Decimal))
        Assert.Equal({"20001", "10002"}, CType(t("plus"), JArray).Select(Function(p) p("plu").ToString()).ToArray())
        Assert.Equal("92001", t("pagos")(0)("plu").ToString())
        Assert.Empty(CType(t("cliente"), JArray))
    End Sub

    ' A number whose last digit is not its check digit is refused before anything is read.
    <Fact>
    Public Sub WrongCheckDigit_Gives400()
        Dim good = Number("101", 912001, Date.Today)
        Dim bad = good.Substring(0, 15) & ((CInt(good.Substring(15)) + 1) Mod 10)
        Dim rs = GetTicket(bad)
        Assert.Equal("400", rs("code").ToString())
        Assert.Equal("Numero de Nota Invalido.", rs("msg").ToString())
        Assert.Equal(0, rs("count").Value(Of Integer))
    End Sub

    ' An earlier day without a backup has no note to read.
    <Fact>
    Public Sub DayWithoutBackup_Gives404()
        Dim rs = GetTicket(Number("101", 912003, New Date(2024, 3, 16)))
        Assert.Equal("404", rs("code").ToString())
        Assert.Equal("No existe respaldo del dia 2024-03-16.", rs("msg").ToString())
        Assert.Equal(0, rs("count").Value(Of Integer))
    End Sub
End Class
