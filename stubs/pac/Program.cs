// Stands in for the e-invoice stamping web service (the PAC): its SOAP 1.1 stamping port
// (operation timbrar, action "urn:timbrar") and its utilities port (operation generarPDF, action
// "urn:generarPDF"), the two operations the back end calls through its generated WCF clients.
// timbrar checks the signed CFDI 4.0 (its seal against its certificate over the original chain
// made with the given XSLT), adds a TimbreFiscalDigital with a new UUID sealed by this
// stand-in's own key, and answers with the stamped XML, the stamp's data and a QR image.
// generarPDF renders the stamped CFDI of a UUID as a PDF. Stamped CFDIs are kept in --store.
//
// Start: dotnet run --project stubs/pac -- --port N --xslt cadenaoriginal_4_0.xslt [--store DIR] [--rfc RFC]
// The code finds it through its configuration file: the client endpoints
// TimbradoEndpoint_TESTING / _PRODUCCION and UtileriasHttp(s)Soap11Endpoint at http://127.0.0.1:N/...
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace PacStub
{
    public static class Program
    {
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";

        public static int Main(string[] args)
        {
            int port = 0;
            string xslt = null, store = Path.Combine(Path.GetTempPath(), "pac-stub"), rfc = "AAA010101AAA";
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--port": port = int.Parse(args[i + 1]); break;
                    case "--xslt": xslt = args[i + 1]; break;
                    case "--store": store = args[i + 1]; break;
                    case "--rfc": rfc = args[i + 1]; break;
                }
            }
            if (port == 0 || xslt == null)
            {
                Console.Error.WriteLine("usage: pac --port N --xslt cadenaoriginal.xslt [--store DIR] [--rfc RFC]");
                return 2;
            }
            Directory.CreateDirectory(store);
            var pac = new Pac(xslt, store, rfc);
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            Console.WriteLine($"pac stand-in on 127.0.0.1:{port}, store {store}");
            while (true)
            {
                var ctx = listener.GetContext();
                Task.Run(() => Handle(ctx, pac));
            }
        }

        private static void Handle(HttpListenerContext ctx, Pac pac)
        {
            string answer;
            int code = 200;
            try
            {
                string body;
                using (var r = new StreamReader(ctx.Request.InputStream, Encoding.UTF8))
                    body = r.ReadToEnd();
                var op = XDocument.Parse(body).Root.Element(Soap + "Body").Elements().First();
                string Arg(string name) => op.Elements().FirstOrDefault(e => e.Name.LocalName == name)?.Value;
                XElement result;
                switch (op.Name.LocalName)
                {
                    case "timbrar":
                        result = pac.Timbrar(Arg("usuario"), Arg("password"), Convert.FromBase64String(Arg("cfdi") ?? ""),
                            string.Equals(Arg("zip"), "true", StringComparison.OrdinalIgnoreCase));
                        break;
                    case "generarPDF":
                        result = pac.GenerarPdf(Arg("usuario"), Arg("password"), Arg("uuid"));
                        break;
                    default:
                        throw new InvalidOperationException("Operation not supported: " + op.Name.LocalName);
                }
                var wrapper = new XElement(op.Name.Namespace + (op.Name.LocalName + "Response"),
                    new XElement(op.Name.Namespace + "return", result.Elements()));
                answer = Envelope(wrapper);
                Console.WriteLine($"{op.Name.LocalName}: {result.Element(Pac.Xsd(op) + "status")?.Value} {result.Element(Pac.Xsd(op) + "mensaje")?.Value}");
            }
            catch (Exception ex)
            {
                code = 500;
                answer = Envelope(new XElement(Soap + "Fault",
                    new XElement("faultcode", "soapenv:Server"), new XElement("faultstring", ex.Message)));
                Console.WriteLine("fault: " + ex.Message);
            }
            var bytes = new UTF8Encoding(false).GetBytes(answer);
            ctx.Response.StatusCode = code;
            ctx.Response.ContentType = "text/xml; charset=utf-8";
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        private static string Envelope(XElement content)
        {
            var env = new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soapenv", Soap.NamespaceName),
                new XElement(Soap + "Body", content));
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + env.ToString(SaveOptions.DisableFormatting);
        }
    }
}
