// Part of the stand-in for the e-invoice stamping web service: the work behind timbrar (check the
// emitter's seal, add the fiscal stamp) and generarPDF (render a stamped CFDI by its UUID).
using System.Globalization;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using System.Xml.Xsl;

namespace PacStub
{
    public class Pac
    {
        private const string Cfdi = "http://www.sat.gob.mx/cfd/4";
        private const string Tfd = "http://www.sat.gob.mx/TimbreFiscalDigital";
        private readonly XslCompiledTransform chain = new XslCompiledTransform();
        private readonly string store, rfc, noCertificado;
        private readonly X509Certificate2 certificate;
        private readonly RSA key = RSA.Create(2048);

        public Pac(string xslt, string store, string rfc)
        {
            chain.Load(xslt);
            this.store = store;
            this.rfc = rfc;
            // Like the tax authority's certificates, the serial is a 20-digit number whose ASCII
            // codes are the serial's bytes.
            var digits = "3" + RandomNumberGenerator.GetInt32(100000000, 999999999) + "00000" + RandomNumberGenerator.GetInt32(100000, 999999);
            noCertificado = digits.PadRight(20, '0');
            // Unlike the tax authority's certificate, this one is self-issued and made anew with a
            // fresh key for each instance, so a stamp's SelloSAT verifies only against the
            // certificadoSAT sent back by the same instance.
            var req = new CertificateRequest("CN=PAC STAND-IN, O=" + rfc, key, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
            var now = DateTimeOffset.Now;
            certificate = req.Create(new X500DistinguishedName("CN=PAC STAND-IN"), X509SignatureGenerator.CreateForRSA(key, RSASignaturePadding.Pkcs1),
                now.AddDays(-1), now.AddYears(4), Encoding.ASCII.GetBytes(noCertificado));
        }

        public static XNamespace Xsd(XElement op) => op.Name.Namespace.NamespaceName + "/xsd";

        public XElement Timbrar(string usuario, string password, byte[] cfdi, bool zip)
        {
            XNamespace ax = "http://timbrado.ws.cfdi.solucionfactible.com/xsd";
            // Any non-empty user and password pass here, while the real service checks them
            // against an account.
            if (string.IsNullOrEmpty(usuario) || string.IsNullOrEmpty(password))
                return Certificacion(ax, 401, "Usuario o contraseña inválidos", null);
            if (zip)
            {
                using var archive = new ZipArchive(new MemoryStream(cfdi));
                using var ms = new MemoryStream();
                archive.Entries[0].Open().CopyTo(ms);
                cfdi = ms.ToArray();
            }

            var doc = new XmlDocument { PreserveWhitespace = false };
            try
            {
                doc.LoadXml(Encoding.UTF8.GetString(cfdi).TrimStart('\uFEFF'));
            }
            catch (XmlException ex)
            {
                return Certificacion(ax, 200, "Proceso de timbrado terminado", Resultado(ax, 301, "Error #CFDI40101] XML mal formado: " + ex.Message));
            }
            var comprobante = doc.DocumentElement;
            // Only the root element, the version, the seal and the issue date are checked here,
            // while the real service also validates the schema, the catalogs and the emitter
            // against the tax authority's rules.
            if (comprobante.LocalName != "Comprobante" || comprobante.NamespaceURI != Cfdi || comprobante.GetAttribute("Version") != "4.0")
                return Certificacion(ax, 200, "Proceso de timbrado terminado", Resultado(ax, 301, "Error #CFDI40101] No es un CFDI versión 4.0"));

            string error = CheckSeal(comprobante);
            if (error != null)
                return Certificacion(ax, 200, "Proceso de timbrado terminado", Resultado(ax, 302, error));

            // The fiscal stamp: its own original chain sealed with this stand-in's key.
            var uuid = Guid.NewGuid().ToString().ToUpperInvariant();
            var fecha = DateTime.Now;
            var fechaTxt = fecha.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture);
            var selloCfd = comprobante.GetAttribute("Sello");
            var cadenaTfd = $"||1.1|{uuid}|{fechaTxt}|{rfc}|{selloCfd}|{noCertificado}||";
            var selloSat = Convert.ToBase64String(key.SignData(Encoding.UTF8.GetBytes(cadenaTfd), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1));

            var complemento = comprobante.GetElementsByTagName("Complemento", Cfdi).Cast<XmlElement>().FirstOrDefault();
            if (complemento == null)
            {
                complemento = doc.CreateElement("cfdi", "Complemento", Cfdi);
                var addenda = comprobante.GetElementsByTagName("Addenda", Cfdi).Cast<XmlElement>().FirstOrDefault();
                if (addenda != null) comprobante.InsertBefore(complemento, addenda); else comprobante.AppendChild(complemento);
            }
            var tfd = doc.CreateElement("tfd", "TimbreFiscalDigital", Tfd);
            tfd.SetAttribute("Version", "1.1");
            tfd.SetAttribute("UUID", uuid);
            tfd.SetAttribute("FechaTimbrado", fechaTxt);
            tfd.SetAttribute("RfcProvCertif", rfc);
            tfd.SetAttribute("SelloCFD", selloCfd);
            tfd.SetAttribute("NoCertificadoSAT", noCertificado);
            tfd.SetAttribute("SelloSAT", selloSat);
            complemento.AppendChild(tfd);

            byte[] stamped;
            using (var ms = new MemoryStream())
            {
                using (var w = XmlWriter.Create(ms, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
                    doc.Save(w);
                stamped = ms.ToArray();
            }
            File.WriteAllBytes(Path.Combine(store, uuid + ".xml"), stamped);

            // The verification QR: UUID, both RFCs, the total and the seal's last eight characters.
            var emisor = (XmlElement)comprobante.GetElementsByTagName("Emisor", Cfdi)[0];
            var receptor = (XmlElement)comprobante.GetElementsByTagName("Receptor", Cfdi)[0];
            decimal.TryParse(comprobante.GetAttribute("Total"), NumberStyles.Number, CultureInfo.InvariantCulture, out var total);
            var qrText = $"?id={uuid}&re={emisor?.GetAttribute("Rfc")}&rr={receptor?.GetAttribute("Rfc")}" +
                         $"&tt={total.ToString("0000000000.000000", CultureInfo.InvariantCulture)}&fe={selloCfd.Substring(Math.Max(0, selloCfd.Length - 8))}";

            var resultado = new XElement(ax + "resultados",
                new XElement(ax + "cadenaOriginal", cadenaTfd),
                new XElement(ax + "certificadoSAT", Convert.ToBase64String(certificate.Export(X509ContentType.Cert))),
                new XElement(ax + "cfdiTimbrado", Convert.ToBase64String(stamped)),
                new XElement(ax + "fechaTimbrado", fechaTxt),
                new XElement(ax + "mensaje", "Comprobante timbrado satisfactoriamente"),
                new XElement(ax + "qrCode", Convert.ToBase64String(Png.Qr(qrText))),
                new XElement(ax + "selloSAT", selloSat),
                new XElement(ax + "status", 200),
                new XElement(ax + "uuid", uuid),
                new XElement(ax + "versionTFD", "1.1"));
            return Certificacion(ax, 200, "Proceso de timbrado exitoso", resultado);
        }

        // The emitter's checks: the certificate's number is NoCertificado and the seal is the
        // certificate's SHA-256 RSA signature of the original chain. Null when both hold.
        private string CheckSeal(XmlElement comprobante)
        {
            X509Certificate2 cer;
            try
            {
                cer = X509CertificateLoader.LoadCertificate(Convert.FromBase64String(comprobante.GetAttribute("Certificado")));
            }
            catch (Exception)
            {
                return "Error #CFDI40103] El certificado no es válido";
            }
            // The certificate is matched only by serial number and key, with no check of its
            // issuer, validity period or revocation, which the real service requires.
            var serial = Encoding.ASCII.GetString(cer.GetSerialNumber().Reverse().ToArray());
            if (serial != comprobante.GetAttribute("NoCertificado"))
                return "Error #CFDI40104] NoCertificado no corresponde al certificado";
            var sb = new StringBuilder();
            using (var w = new StringWriter(sb))
                chain.Transform(new XPathDocument(new XmlNodeReader(comprobante.OwnerDocument)), null, w);
            var cadena = sb.ToString();
            byte[] sello;
            try
            {
                sello = Convert.FromBase64String(comprobante.GetAttribute("Sello"));
            }
            catch (FormatException)
            {
                return "Error #CFDI40102] El sello no es base64";
            }
            using var pub = cer.GetRSAPublicKey();
            if (pub == null || !pub.VerifyData(Encoding.UTF8.GetBytes(cadena), sello, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
                return "Error #CFDI40102] El resultado de la digestión debe ser igual al resultado de la desencripción del sello";
            if (DateTime.TryParse(comprobante.GetAttribute("Fecha"), CultureInfo.InvariantCulture, DateTimeStyles.None, out var fecha) &&
                (fecha > DateTime.Now.AddMinutes(10) || fecha < DateTime.Now.AddHours(-72)))
                return "Error #CFDI40101] La fecha de emisión no está dentro de las 72 horas";
            return null;
        }

        public XElement GenerarPdf(string usuario, string password, string uuid)
        {
            XNamespace ax = "http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd";
            var file = Path.Combine(store, (uuid ?? "").ToUpperInvariant() + ".xml");
            if (string.IsNullOrEmpty(usuario) || string.IsNullOrEmpty(password))
                return Pdf(ax, 401, "Usuario o contraseña inválidos", null);
            if (string.IsNullOrEmpty(uuid) || !File.Exists(file) || uuid.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                return Pdf(ax, 404, "No se encontró el comprobante " + uuid, null);
            return Pdf(ax, 200, "PDF generado", Render(XDocument.Load(file)));
        }

        /// <summary>
        /// Renders only plain text lines with no layout and no QR code, unlike the printed form of
        /// a CFDI from the real service.
        /// </summary>
        private static byte[] Render(XDocument doc)
        {
            XNamespace c = Cfdi, t = Tfd;
            var comp = doc.Root;
            var pdf = new PdfText();
            string A(XElement e, string name) => e?.Attribute(name)?.Value ?? "";
            pdf.Heading("COMPROBANTE FISCAL DIGITAL POR INTERNET " + A(comp, "Serie") + A(comp, "Folio"));
            pdf.Line($"Fecha: {A(comp, "Fecha")}   Tipo: {A(comp, "TipoDeComprobante")}   Lugar de expedición: {A(comp, "LugarExpedicion")}");
            var em = comp.Element(c + "Emisor");
            pdf.Line($"Emisor: {A(em, "Rfc")}  {A(em, "Nombre")}  Régimen fiscal {A(em, "RegimenFiscal")}");
            var re = comp.Element(c + "Receptor");
            pdf.Line($"Receptor: {A(re, "Rfc")}  {A(re, "Nombre")}  Uso CFDI {A(re, "UsoCFDI")}  Régimen fiscal {A(re, "RegimenFiscalReceptor")}  C.P. {A(re, "DomicilioFiscalReceptor")}");
            pdf.Line("");
            pdf.Line("Cantidad  Clave  Descripción  Valor unitario  Importe");
            foreach (var con in comp.Element(c + "Conceptos")?.Elements(c + "Concepto") ?? Enumerable.Empty<XElement>())
                pdf.Line($"{A(con, "Cantidad")}  {A(con, "ClaveProdServ")}  {A(con, "Descripcion")}  {A(con, "ValorUnitario")}  {A(con, "Importe")}");
            pdf.Line("");
            pdf.Line($"Subtotal: {A(comp, "SubTotal")}   Descuento: {A(comp, "Descuento")}   Impuestos trasladados: {A(comp.Element(c + "Impuestos"), "TotalImpuestosTrasladados")}   Total: {A(comp, "Total")} {A(comp, "Moneda")}");
            pdf.Line($"Forma de pago: {A(comp, "FormaPago")}   Método de pago: {A(comp, "MetodoPago")}");
            var tfd = comp.Element(c + "Complemento")?.Element(t + "TimbreFiscalDigital");
            pdf.Line("");
            pdf.Line($"Folio fiscal (UUID): {A(tfd, "UUID")}   Fecha de certificación: {A(tfd, "FechaTimbrado")}");
            pdf.Line($"No. de certificado del emisor: {A(comp, "NoCertificado")}   No. de certificado SAT: {A(tfd, "NoCertificadoSAT")}");
            pdf.Line("Sello digital del CFDI: " + A(comp, "Sello"));
            pdf.Line("Sello del SAT: " + A(tfd, "SelloSAT"));
            pdf.Line($"Cadena original del complemento de certificación: ||1.1|{A(tfd, "UUID")}|{A(tfd, "FechaTimbrado")}|{A(tfd, "RfcProvCertif")}|{A(tfd, "SelloCFD")}|{A(tfd, "NoCertificadoSAT")}||");
            return pdf.ToArray();
        }

        private static XElement Certificacion(XNamespace ax, int status, string mensaje, XElement resultado) =>
            new XElement("return", new XElement(ax + "mensaje", mensaje), resultado, new XElement(ax + "status", status));

        private static XElement Resultado(XNamespace ax, int status, string mensaje) =>
            new XElement(ax + "resultados", new XElement(ax + "mensaje", mensaje), new XElement(ax + "status", status));

        private static XElement Pdf(XNamespace ax, int status, string mensaje, byte[] pdf) =>
            new XElement("return", new XElement(ax + "mensaje", mensaje),
                pdf == null ? null : new XElement(ax + "pdf", Convert.ToBase64String(pdf)), new XElement(ax + "status", status));
    }
}
