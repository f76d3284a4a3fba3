Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The stamping service (stubs/pac) at the address of the configuration file's client endpoints
''' (read once per process, so the run takes its port from there) and the mail server
''' (stubs/smtp) on a free port.
''' </summary>
Public Class RfcStandIns
    Implements IDisposable

    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "RfcTests." & Guid.NewGuid.ToString("N"))
    Public ReadOnly PacPort As Integer = CInt(Regex.Match(File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile),
        "name=""TimbradoEndpoint_TESTING"" address=""http://127\.0\.0\.1:(\d+)/").Groups(1).Value)
    Public ReadOnly SmtpPort As Integer = FreePort()
    Public ReadOnly MailDir As String = Path.Combine(Dir, "mail")
    Private ReadOnly procs As New List(Of Process)

    Public Sub New()
        procs.Add(StartStandIn("pac", $"--port {PacPort} --store ""{Path.Combine(Dir, "pac")}"" --xslt ""{Path.Combine(Root, "003_CalraRen", "src", "7z", "Rfc", "Base40", "cadenaoriginal_4_0.xslt")}""", PacPort))
        procs.Add(StartStandIn("smtp", $"--port {SmtpPort} --dir ""{MailDir}""", SmtpPort))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In procs
            Try
                If Not p.HasExited Then p.Kill()
                p.WaitForExit(5000)
            Catch ex As Exception
            End Try
        Next
        Try
            Directory.Delete(Dir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' E-invoicing routes over HTTP through Startup: tax clients, tickets, the CFDI 4.0 invoice
''' (signed with the test certificate in cert/, stamped by stubs/pac, mailed through stubs/smtp),
''' and the CFDI catalogues. Tickets of seed/rfc.sql; settings of seed/rfc/BDRfc.sql.
''' </summary>
<Collection("Sql")>
Public Class RfcTests
    Implements IClassFixture(Of RfcStandIns)

    Private Shared seeded As Boolean
    Private ReadOnly s As SqlFixture
    Private ReadOnly st As RfcStandIns

    Public Sub New(fixture As SqlFixture, standIns As RfcStandIns)
        s = fixture
        st = standIns
        If seeded Then Return
        ' The year's BDRfc of the licence, with this run's branch server and mail port.
        Using cn As New SqlConnection($"Server={s.SqlServer};uid=sa;pwd=x;database=BDRfc_{SqlFixture.Licence}_{Date.Today.Year}")
            cn.Open()
            For Each batch In Regex.Split(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "seed", "rfc", "BDRfc.sql")), "^GO\s*$", RegexOptions.Multiline)
                If batch.Trim() = "" Then Continue For
                Using cmd As New SqlCommand(batch, cn)
                    cmd.Parameters.AddWithValue("@svr", s.SqlServer)
                    cmd.Parameters.AddWithValue("@smtp", st.SmtpPort.ToString())
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The year's invoice folders, which the invoicing makes under the system drive's documents
        ' root while it writes them under the (here moved) documents root.
        Directory.CreateDirectory(CalraRen.Vars.mPathDocs & "FE\Ventas\Cfd\" & Date.Today.Year)
        Directory.CreateDirectory(CalraRen.Vars.mPathDocs & "FE\Ventas\Pdf\" & Date.Today.Year)
        ' The emitter's certificate, its key and their .pfx where the invoicing reads them.
        Dim cer = CalraRen.Vars.mPathDocsPdv & "Rfc\Cer\"
        Directory.CreateDirectory(cer)
        For Each f In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "cert"))
            File.Copy(f, cer & Path.GetFileName(f), True)
        Next
        ' The back end tells the self-hosted program (files beside it) from IIS by the domain's entry
        ' assembly, which the test runner's domain lacks: running a program of the build here (the
        ' 7-Zip stand-in, told to print nothing) gives it one, as in IxmeLin.exe.
        AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "z7za.exe"), {"-bso0", "-bse0", "-bsp0"})
        seeded = True
    End Sub

    Private Function Call_(method As HttpMethod, route As String, Optional json As String = Nothing) As (Code As HttpStatusCode, Body As JObject)
        Dim resp = s.Send(method, route, s.Token(), json)
        Dim text = resp.Content.ReadAsStringAsync().Result
        Return (resp.StatusCode, If(text.StartsWith("{"), JObject.Parse(text), New JObject From {{"text", text}}))
    End Function

    ' Ticket code: folio, today as MMddyy and the check digit.
    Private Shared Function TicketCode(folio As String) As String
        Dim code = folio & Date.Today.ToString("MMddyy")
        Return code & CalraRen.Rfc_Facturar.ChecksumEAN13(code)
    End Function

    Private Shared Function Client(rfc As String, nombre As String, email As String) As String
        Return New JObject From {{"rfc", rfc}, {"nombre", nombre}, {"calle", "AV JUAREZ"}, {"numero", "10"}, {"colonia", "CENTRO"},
            {"ciudad", "GUADALAJARA"}, {"codigoPostal", "44100"}, {"municipio", "GUADALAJARA"}, {"estado", "JALISCO"}, {"pais", "MEXICO"},
            {"email", email}, {"cc", ""}, {"regimenFiscal", New JObject From {{"c_RegimenFiscal", "612"}, {"Descripcion", ""}}}}.ToString()
    End Function

    ' The job: a registered client invoices a ticket; the stamped XML carries the stamp, its chain
    ' and seal verify with the test certificate, the PDF and a mail with both files arrive, and the
    ' ticket then shows as invoiced with its stored files, also when invoiced again.
    <Fact>
    Public Sub Facturar_StampsMailsAndStoresTheInvoice()
        Dim ticket = TicketCode("000501")
        Assert.Equal(HttpStatusCode.OK, Call_(HttpMethod.Put, "rfcclientes", Client("GOMJ800101AB3", "JUAN GOMEZ MARTINEZ", "juan@cliente.example")).Code)

        Dim before = Call_(HttpMethod.Get, "rfcticket/" & ticket)
        Assert.True(before.Code = HttpStatusCode.OK, before.Body.ToString())
        Assert.False(before.Body("factura").Value(Of Boolean))
        Assert.Equal(290D, before.Body("total").Value(Of Decimal))

        Dim body = New JObject From {{"rfc", "GOMJ800101AB3"}, {"nota", ticket}, {"correo", "juan@cliente.example"},
            {"correoCc", "contador@cliente.example"}, {"usoCFDI", "G03"}}.ToString()
        Dim fac = Call_(HttpMethod.Post, "rfcfacturar", body)
        Assert.True(fac.Code = HttpStatusCode.Created, fac.Body.ToString())
        Dim uuid = fac.Body("uuid").ToString()
        Assert.Matches("^[0-9A-F]{8}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{12}$", uuid)

        ' The stamped XML: its stamp, and the emitter's seal over the original chain.
        Dim xml As New XmlDocument()
        xml.LoadXml(Encoding.UTF8.GetString(Convert.FromBase64String(fac.Body("xmlFile64").ToString())).TrimStart(ChrW(&HFEFF)))
        Dim ns As New XmlNamespaceManager(xml.NameTable)
        ns.AddNamespace("cfdi", "http://www.sat.gob.mx/cfd/4")
        ns.AddNamespace("tfd", "http://www.sat.gob.mx/TimbreFiscalDigital")
        Dim comp = CType(xml.SelectSingleNode("/cfdi:Comprobante", ns), XmlElement)
        Dim tfd = CType(xml.SelectSingleNode("/cfdi:Comprobante/cfdi:Complemento/tfd:TimbreFiscalDigital", ns), XmlElement)
        Assert.Equal(uuid, tfd.GetAttribute("UUID"))
        Assert.Equal(comp.GetAttribute("Sello"), tfd.GetAttribute("SelloCFD"))
        Assert.Equal("290.00", comp.GetAttribute("Total"))
        Assert.Equal("GOMJ800101AB3", CType(xml.SelectSingleNode("//cfdi:Receptor", ns), XmlElement).GetAttribute("Rfc"))
        Dim xslt As New XslCompiledTransform()
        xslt.Load(Path.Combine(Root, "003_CalraRen", "src", "7z", "Rfc", "Base40", "cadenaoriginal_4_0.xslt"))
        Dim chain As New StringWriter()
        xslt.Transform(New XPathDocument(New XmlNodeReader(xml)), Nothing, chain)
        Assert.StartsWith("||4.0|A|", chain.ToString())
        Dim cer = New X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "cert", "csd_prueba.cer"))
        Assert.Equal(Convert.ToBase64String(cer.RawData), comp.GetAttribute("Certificado"))
        Assert.Equal("30001000000500000001", comp.GetAttribute("NoCertificado"))
        Dim rsa = CType(cer.PublicKey.Key, RSACryptoServiceProvider)
        Assert.True(rsa.VerifyData(Encoding.UTF8.GetBytes(chain.ToString()), "SHA256", Convert.FromBase64String(comp.GetAttribute("Sello"))))

        Assert.StartsWith("%PDF", Encoding.ASCII.GetString(Convert.FromBase64String(fac.Body("pdfFile64").ToString())).Substring(0, 4))

        ' The mail, to the customer with the copy, with the PDF and the XML.
        Dim mail = Directory.GetFiles(st.MailDir, "*.eml").Select(Function(f) File.ReadAllText(f)).Single(Function(m) m.Contains("juan@cliente.example"))
        Assert.Contains("X-Envelope-To: juan@cliente.example, contador@cliente.example", mail)
        Assert.Matches("(?m)^Subject: .*Factura A00001201 ", mail)
        Assert.Matches("filename=""?A00001201 [^""\r\n]*JUAN GOMEZ MARTINEZ\.pdf", mail)
        Assert.Matches("filename=""?A00001201 [^""\r\n]*JUAN GOMEZ MARTINEZ\.xml", mail)

        ' Invoiced: the ticket and a second request answer with the stored files.
        Dim after = Call_(HttpMethod.Get, "rfcticket/" & ticket)
        Assert.True(after.Body("factura").Value(Of Boolean), after.Body.ToString())
        Assert.Equal(uuid, after.Body("datosFactura")("uuid").ToString())
        Assert.Equal(fac.Body("xmlFile64").ToString(), after.Body("datosFactura")("xmlFile64").ToString())
        Dim again = Call_(HttpMethod.Post, "rfcfacturar", body)
        Assert.True(again.Code = HttpStatusCode.OK, again.Body.ToString())
        Assert.Equal(uuid, again.Body("uuid").ToString())
        Assert.Equal(fac.Body("pdfFile64").ToString(), again.Body("pdfFile64").ToString())
    End Sub

    ' A client is registered with the next client number, read back by RFC and updated.
    <Fact>
    Public Sub RfcClientes_RegisterReadBackAndUpdate()
        Dim put = Call_(HttpMethod.Put, "rfcclientes", Client("LOPA850505CD7", "ANA LOPEZ PEREZ", "ana@cliente.example"))
        Assert.True(put.Code = HttpStatusCode.OK, put.Body.ToString())
        Assert.Equal("RFC creado correctamente!", put.Body("msg").ToString())
        Dim numCliente = put.Body("clients")(0)("numCliente").ToString()
        Assert.Matches("^\d{5}$", numCliente)

        Dim found = Call_(HttpMethod.Get, "rfcclientes?rfc=LOPA850505CD7")
        Assert.Equal(HttpStatusCode.OK, found.Code)
        Assert.Equal("ANA LOPEZ PEREZ", found.Body("clients")(0)("nombre").ToString())
        Assert.Equal("612", found.Body("clients")(0)("regimenFiscal")("c_RegimenFiscal").ToString())

        Dim upd = Call_(HttpMethod.Put, "rfcclientes/LOPA850505CD7", Client("LOPA850505CD7", "ANA LOPEZ PEREZ DE LA O", "ana.lopez@cliente.example"))
        Assert.Equal("RFC actualizado correctamente!", upd.Body("msg").ToString())
        Dim again = Call_(HttpMethod.Get, "rfcclientes/LOPA850505CD7")
        Assert.Equal(HttpStatusCode.OK, again.Code)
        Assert.Equal(1, again.Body("count").Value(Of Integer))
        Assert.Equal("ANA LOPEZ PEREZ DE LA O", again.Body("clients")(0)("nombre").ToString())
        Assert.Equal(numCliente, again.Body("clients")(0)("numCliente").ToString())
        Assert.Equal(HttpStatusCode.NotFound, Call_(HttpMethod.Get, "rfcclientes?rfc=NOEX010101AAA").Code)
    End Sub

    ' An RFC that is not registered is refused before the ticket is read.
    <Fact>
    Public Sub Facturar_UnknownRfc_IsRefused()
        Dim body = New JObject From {{"rfc", "DESC010101AB9"}, {"nota", TicketCode("000502")}, {"correo", "x@cliente.example"},
            {"correoCc", ""}, {"usoCFDI", "G03"}}.ToString()
        Dim r = Call_(HttpMethod.Post, "rfcfacturar", body)
        Assert.Equal(HttpStatusCode.BadRequest, r.Code)
        Assert.Equal("No se encontro cliente!!", r.Body("msg").ToString())
        Assert.Equal("", r.Body("uuid").ToString())
    End Sub

    ' A ticket code whose check digit does not match, or that holds a letter, is not valid.
    <Fact>
    Public Sub Ticket_BadCheckDigit_IsNotValid()
        Dim code = TicketCode("000502")
        Dim bad = code.Substring(0, 12) & ((CInt(code.Substring(12)) + 1) Mod 10)
        Dim r = Call_(HttpMethod.Get, "rfcticket/" & bad)
        Assert.Equal(HttpStatusCode.BadRequest, r.Code)
        Assert.StartsWith("Número de Ticket no", r.Body("msg").ToString())
        For Each letter In {code.Substring(0, 12) & "X", code.Substring(0, 7) & "X" & code.Substring(8)}
            Assert.Equal(HttpStatusCode.BadRequest, Call_(HttpMethod.Get, "rfcticket/" & letter).Code)
        Next
        Dim ok = Call_(HttpMethod.Get, "rfcticket/" & code)
        Assert.Equal(HttpStatusCode.OK, ok.Code)
        Assert.Equal(104.28D, ok.Body("total").Value(Of Decimal))
    End Sub

    ' Every ticket as text is for admins only, as its JSON twin.
    <Fact>
    Public Sub AllTicketsTxt_ReadOnlyUser_IsRefused()
        Dim resp = s.Send(HttpMethod.Get, "rfcallticketstxt", s.Token("lector"))
        Assert.False(resp.IsSuccessStatusCode, resp.Content.ReadAsStringAsync().Result)
    End Sub

    ' usocfdi: the CFDI uses and tax regimes of the data store's catalogues.
    <Fact>
    Public Sub UsoCfdi_AnswersTheCatalogues()
        Dim r = Call_(HttpMethod.Get, "usocfdi")
        Assert.Equal(HttpStatusCode.OK, r.Code)
        Assert.True(r.Body("status").Value(Of Boolean), r.Body.ToString())
        Assert.Contains(r.Body("UsoCFDI"), Function(u) u("c_UsoCFDI").ToString() = "G03")
        Assert.Contains(r.Body("RegimenFiscal"), Function(u) u("c_RegimenFiscal").ToString() = "612")
        Assert.Equal(CType(r.Body("UsoCFDI"), JArray).Count, r.Body("countUsoCFDI").Value(Of Integer))
    End Sub

    ' cfdidata: the emitter of RfcParametros with its default use and the catalogues.
    <Fact>
    Public Sub CfdiData_AnswersTheEmitterAndCatalogues()
        Dim r = Call_(HttpMethod.Get, "cfdidata")
        Assert.Equal(HttpStatusCode.OK, r.Code)
        Assert.Equal("PRU030201AB1", r.Body("rfc").ToString())
        Assert.Equal("EMPRESA DE PRUEBA SA DE CV", r.Body("nombre").ToString())
        Assert.Equal("G03", r.Body("defaultUsoCfdi").ToString())
        Assert.Contains(r.Body("usosCfdi"), Function(u) u("Descripcion").ToString().StartsWith("G03 "))
    End Sub
End Class
