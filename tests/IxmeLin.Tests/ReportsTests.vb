Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports CalraRen

''' <summary>
''' Each branch's till: one more SQL Server stand-in per branch holding its own BDPdv
''' (db/BDPdv.sql, then seed/reports/branch7NN.sql), so that the branch's sales are only its own.
''' The branch list (PdvSuc of the shared stand-in, seed/reports.sql) names these servers.
''' </summary>
Public Class ReportsBranches
    Implements IDisposable

    Public ReadOnly Servers As New Dictionary(Of String, String)
    Private ReadOnly procs As New List(Of Process)
    Private ReadOnly dirs As New List(Of String)

    Public Sub New()
        For Each suc In {"701", "702"}
            Dim port = FreePort()
            Dim data = Path.Combine(Path.GetTempPath(), "IxmeLin.Reports." & suc & "." & Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(data)
            dirs.Add(data)
            Dim seed = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "seed", "reports", "branch" & suc & ".sql"))
            procs.Add(StartStandIn("sqlserver", $"--port {port} --data ""{data}"" --init ""{Path.Combine(Root, "db", "BDPdv.sql")}"" --init ""{seed}""", port))
            Servers(suc) = "127.0.0.1," & port
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In procs
            Try
                If Not p.HasExited Then p.Kill()
                p.WaitForExit(5000)
            Catch ex As Exception
            End Try
        Next
        For Each d In dirs
            Try
                Directory.Delete(d, True)
            Catch ex As Exception
            End Try
        Next
    End Sub
End Class

''' <summary>
''' Report and data routes over HTTP through Startup: live reports from each branch's BDPdv, the
''' PDF of a report, a branch's upload read back by the data route and by the cloud reports.
''' </summary>
<Collection("Sql")>
Public Class ReportsTests
    Implements IClassFixture(Of ReportsBranches)

    Private ReadOnly s As SqlFixture

    Public Sub New(fixture As SqlFixture, branches As ReportsBranches)
        s = fixture
        For Each b In branches.Servers
            s.Scalar("BDPdv", $"UPDATE PdvSuc SET PdvSuc_Url = '{b.Value}' WHERE PdvSuc_Cve = '{b.Key}'")
        Next
    End Sub

    Private Function GetJson(route As String, Optional expected As HttpStatusCode = HttpStatusCode.OK) As JObject
        Dim resp = s.Send(HttpMethod.Get, route, s.Token())
        Dim text = resp.Content.ReadAsStringAsync().Result
        Assert.True(resp.StatusCode = expected, route & ": " & CInt(resp.StatusCode) & " " & text)
        Return JObject.Parse(text)
    End Function

    Private Shared Function Vars(rep As JObject) As JObject
        Return CType(rep("data")("variables")(0), JObject)
    End Function

    Private Shared Function Row(rep As JObject, id As Integer) As JToken
        Return Enumerable.First(rep("data")("data"), Function(r) r("id").Value(Of Integer) = id)
    End Function

    ' 01 and 27 of branch 701: lines not voided 50+8, 100+16, 200+32 (closed) and 25+4 (open);
    ' one voided line 25+4; a courtesy payment of 32. 27 adds the subtotals of all lines and the
    ' tax of the closed ones: 375 + 56.
    <Fact>
    Public Sub Report01And27_TotalsOfTheBranchDay()
        Dim r01 = GetJson("reports/01/701?userid=gerente70")
        Dim v = Vars(r01)
        Assert.Equal(406D, v("TotalCerrado").Value(Of Decimal))
        Assert.Equal(29D, v("TotalAbierto").Value(Of Decimal))
        Assert.Equal(435D, v("TotalVenta").Value(Of Decimal))
        Assert.Equal(29D, v("TotalCancelaciones").Value(Of Decimal))
        Assert.Equal(32D, v("TotalCortesiasYDescuentos").Value(Of Decimal))
        Assert.Equal(2, v("NumeroDeCuentas").Value(Of Integer))
        Assert.Equal(1, v("NumeroDeCuentasAbiertas").Value(Of Integer))
        Assert.Equal("BEBIDAS", Row(r01, 1)("Nombre").ToString())
        Assert.Equal(87D, Row(r01, 1)("Importe").Value(Of Decimal))
        Assert.Equal(348D, Row(r01, 2)("Importe").Value(Of Decimal))
        Assert.Equal(80D, Row(r01, 2)("Porcentaje").Value(Of Decimal))

        Dim v27 = Vars(GetJson("reports/27/701?userid=gerente70"))
        Assert.Equal(375D, v27("TotalVentasSub").Value(Of Decimal))
        Assert.Equal(56D, v27("TotalVentasIva").Value(Of Decimal))
        Assert.Equal(431D, v27("TotalVentas").Value(Of Decimal))
        Assert.Equal(174D, v27("EfectivoCobrado").Value(Of Decimal))
        Assert.Equal(406D, v27("TotalCobrado").Value(Of Decimal))           ' 174 cash + 200 card + 32 courtesy
        Assert.Equal(6, v27("NumeroPersonas").Value(Of Integer))
        Assert.Equal(3, v27("NumeroCuentas").Value(Of Integer))
    End Sub

    ' 04 by hour (the day runs past midnight), 10 top products, 14 account audit, 16 courtesies,
    ' 17 cancellations and 26 sale types of the same day.
    <Fact>
    Public Sub ReportsBreakdowns_TotalsOfTheBranchDay()
        Dim r04 = GetJson("reports/04/701?userid=gerente70")
        Assert.Equal(435D, Vars(r04)("TotalVenta").Value(Of Decimal))
        Assert.Equal(174D, Row(r04, 24)("Importe").Value(Of Decimal))    ' 23 - 00: 58 + 116
        Assert.Equal(261D, Row(r04, 1)("Importe").Value(Of Decimal))     ' 00 - 01: 232 + 29

        Dim r10 = GetJson("reports/10/701?userid=gerente70")
        Assert.Equal(435D, Vars(r10)("TotalVenta").Value(Of Decimal))
        Assert.Equal("21001", Row(r10, 1)("PLU").ToString())                ' tacos 3 for 348
        Assert.Equal(348D, Row(r10, 1)("Total").Value(Of Decimal))
        Assert.Equal(87D, Row(r10, 2)("Total").Value(Of Decimal))

        Dim v14 = Vars(GetJson("reports/14/701?userid=gerente70"))
        Assert.Equal(406D, v14("TotalCobrado").Value(Of Decimal))
        Assert.Equal(29D, v14("TotalAbierto").Value(Of Decimal))

        Dim v16 = Vars(GetJson("reports/16/701?userid=gerente70"))
        Assert.Equal(32D, v16("TotalCortDesc").Value(Of Decimal))

        Dim r17 = GetJson("reports/17/701?userid=gerente70")
        Assert.Equal(29D, Vars(r17)("TotalCancelaciones").Value(Of Decimal))
        Assert.Equal("701002", Row(r17, 1)("Cuenta").ToString())

        Dim r26 = GetJson("reports/26/701?userid=gerente70")
        Assert.Equal(435D, Vars(r26)("TotalVenta").Value(Of Decimal))
        Dim comedor = Enumerable.First(r26("data")("data"), Function(r) r("Tipo").ToString() = "COMEDOR")
        Assert.Equal(406D, comedor("Total").Value(Of Decimal))
    End Sub

    ' 98 realtime reads every branch of the list from its own server; 99 gives the day's total.
    <Fact>
    Public Sub Report98And99_BranchesAndStats()
        Dim r98 = GetJson("reports/98/701?userid=gerente70&realtime=1")
        Assert.Equal(551, Vars(r98)("VentaTotal").Value(Of Integer))
        Assert.Equal(2, Vars(r98)("NumeroSucursales").Value(Of Integer))
        Dim norte = Enumerable.First(r98("data")("data"), Function(r) r("Sucursal").ToString() = "702")
        Assert.Equal(116D, norte("Venta").Value(Of Decimal))
        Assert.Equal(4D, norte("Plus").Value(Of Decimal))

        Dim r99 = GetJson("reports/99/701?userid=gerente70")
        Assert.Equal(435D, r99("data")("resumen")(0)("r1").Value(Of Decimal))
        Assert.Equal(5D, r99("data")("comensales")(0)("c2").Value(Of Decimal))  ' people of closed accounts
    End Sub

    ' pdf=1 renders the report's layout (Reps\Rpt\01.rpt, from the layouts the set-up installs).
    <Fact>
    Public Sub Report01Pdf_IsAPdf()
        Dim rpt = Path.Combine(s.DocsRoot, "SierraDocs", "WebApi_Pdv", "Reps", "Rpt")
        Directory.CreateDirectory(rpt)
        Dim layouts = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "007_Init", "src", "zip", "reps", "reps")
        For Each f In Directory.GetFiles(layouts, "*.rpt")
            File.Copy(f, Path.Combine(rpt, Path.GetFileName(f)), True)
        Next
        Dim r01 = GetJson("reports/01/701?userid=gerente70&pdf=1")
        Assert.Equal("Rep01.pdf", r01("fileName").ToString())
        Dim pdf = Convert.FromBase64String(r01("pdfFile64").ToString())
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(pdf, 0, 4))
        Assert.Contains("BEBIDAS", Text.Encoding.ASCII.GetString(pdf))
        ' 17 of a till without cancellation reasons prints the default ones.
        Dim r17 = GetJson("reports/17/701?userid=gerente70&pdf=1")
        Assert.Contains("Mal Servicio", Text.Encoding.ASCII.GetString(Convert.FromBase64String(r17("pdfFile64").ToString())))
    End Sub

    <Fact>
    Public Sub ReportThatDoesNotExist_Is400()
        Dim rep = GetJson("reports/33/701?userid=gerente70", HttpStatusCode.BadRequest)
        Assert.Equal("Reporte no disponible.", rep("msg").ToString())
    End Sub

    ' userid is checked against BDSvc's usuarios: unknown and inactive users are refused.
    <Theory>
    <InlineData("nadie70", "does not exists")>
    <InlineData("baja70", "inactive")>
    Public Sub UserNotInBDSvc_Is401(userid As String, msg As String)
        Dim rep = GetJson("reports/01/701?userid=" & userid, HttpStatusCode.Unauthorized)
        Assert.Contains(msg, rep("msg").ToString())
    End Sub

    ' What branch 701 (and 702) would upload: every report its own code generates, compressed and
    ' ciphered as the cloud readers decode it.
    Private Function Upload(suc As String) As ReportsSendData
        Dim reps As New CalraRen.Pdv_Reports()
        Dim all = reps.GetAllReportsCmd(suc, "0", False).Result
        Dim payload As New AllReportsResponse With {.cliente = "000070", .sucursal = suc, .descripcion = "SUCURSAL " & suc,
            .horaCreacion = Date.Now, .horaCreacionUTC = Date.UtcNow, .reportsVector = CalraRen.Vars.mStrReportsVector, .allReportsData = all, .count = all.Count}
        Dim cipher = Function(o As Object) CalraRen.Vars.AesEncryption.Encrypt_CBC(Convert.ToBase64String(CalraRen.SubsFunc_Generic.CompressString(JsonConvert.SerializeObject(o))))
        Return New ReportsSendData With {.client = "70", .site = suc, .data = cipher(payload),
            .data98 = cipher(Enumerable.First(all, Function(r) r.reportid = 98).reportdata)}
    End Function

    ' An upload is stored in BDDat (made by the code itself); the data route reads it back and the
    ' cloud reports answer from it; a group's 98 adds up its branches.
    <Fact>
    Public Sub Upload_ThenDataAndCloudReportsReadIt()
        For Each suc In {"701", "702"}
            Dim resp = s.Send(HttpMethod.Post, "uploadreports/70/" & suc, s.Token(), JsonConvert.SerializeObject(Upload(suc)))
            Assert.True(resp.StatusCode = HttpStatusCode.OK, resp.Content.ReadAsStringAsync().Result)
        Next
        Dim wrong = s.Send(HttpMethod.Post, "uploadreports/70/702", s.Token(), JsonConvert.SerializeObject(Upload("701")))
        Assert.Equal(HttpStatusCode.Forbidden, wrong.StatusCode)

        Dim data = GetJson("data/70/701")
        Assert.Equal("000070", data("cliente").ToString())
        Dim r01 = Enumerable.First(data("allReportsData"), Function(r) r("reportid").Value(Of Integer) = 1)("reportdata")
        Assert.Equal(435D, r01("data")("variables")(0)("TotalVenta").Value(Of Decimal))

        Dim cloud01 = GetJson("70/reports/01/701?userid=gerente70")
        Assert.Equal(435D, Vars(cloud01)("TotalVenta").Value(Of Decimal))
        Dim cloud27 = GetJson("70/reports/27/702?userid=gerente70")
        Assert.Equal(116D, Vars(cloud27)("TotalVentas").Value(Of Decimal))
        Dim group98 = GetJson("70/reports/98/701?userid=gerente70&group=70")
        Assert.Equal(551, Vars(group98)("VentaTotal").Value(Of Integer))
    End Sub

    ' pdvdata: the till's data set, compressed then base64.
    <Fact>
    Public Sub PdvData_IsTheCompressedDataSet()
        Dim rep = GetJson("pdvdata/01")
        Dim ds = JsonConvert.DeserializeObject(Of DataSet)(CalraRen.SubsFunc_Generic.DecompressString(Convert.FromBase64String(rep("datasetPdv").ToString())))
        Assert.True(ds.Tables.Contains("PdvCdx"))
        Assert.Contains(ds.Tables("PdvSuc").Rows.Cast(Of DataRow), Function(r) r("PdvSuc_Cve").ToString().Trim() = "701")
    End Sub

    ' version/{sys}: line sys of Install\versft.dat (version,date,name,file).
    <Fact>
    Public Sub Version_ReadsTheVersionsFile()
        Dim dir = Path.Combine(Path.GetDirectoryName(GetType(Sft_Version).Assembly.Location), "Install")
        Directory.CreateDirectory(dir)
        File.WriteAllLines(Path.Combine(dir, "versft.dat"), {"1.0.0,2025-01-01,Pdv,pdv.zip", "2.3.4,2025-03-14,Reportes,reps.zip"})
        Try
            ' Self-hosted, as FrmMain runs it (under the test runner the entry assembly is not IxmeLin).
            CalraRen.Vars.mBolOwin = True
            Dim v = GetJson("version/1")
            Assert.Equal("2.3.4", v("version").ToString())
            Assert.Equal("reps.zip", v("updateFile").ToString())
            ' A line that the file does not have is a failure.
            Assert.False(GetJson("version/5", HttpStatusCode.InternalServerError)("sucess").Value(Of Boolean))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
