// Stands in for a mail server: an SMTP server on 127.0.0.1 (EHLO/HELO, AUTH LOGIN/PLAIN with any
// credentials, MAIL, RCPT, DATA, RSET, NOOP, QUIT; no TLS) that writes each message it accepts,
// as received, to a .eml file in a folder, with the envelope sender and recipients in
// X-Envelope-From / X-Envelope-To header lines on top.
//
// Start: dotnet run --project stubs/smtp -- --port N --dir DIR
// The code finds it through its settings: RfcParametros' SMTP server 127.0.0.1, port N, security off.
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SmtpStub
{
    public static class Program
    {
        private static int count;

        public static int Main(string[] args)
        {
            int port = 0;
            string dir = null;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                if (args[i] == "--dir") dir = args[i + 1];
            }
            if (port == 0 || dir == null)
            {
                Console.Error.WriteLine("usage: smtp --port N --dir DIR");
                return 2;
            }
            Directory.CreateDirectory(dir);
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine($"smtp stand-in on 127.0.0.1:{port}, messages in {dir}");
            while (true)
            {
                var client = listener.AcceptTcpClient();
                Task.Run(() => Session(client, dir));
            }
        }

        private static void Session(TcpClient client, string dir)
        {
            using (client)
            using (var stream = client.GetStream())
            using (var reader = new StreamReader(stream, Encoding.Latin1))
            using (var writer = new StreamWriter(stream, Encoding.Latin1) { NewLine = "\r\n", AutoFlush = true })
            {
                string from = null;
                var to = new List<string>();
                writer.WriteLine("220 127.0.0.1 SMTP stand-in ready");
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    var verb = line.Split(' ')[0].ToUpperInvariant();
                    switch (verb)
                    {
                        // A second EHLO or HELO here leaves the sender and recipients of an open
                        // transaction in place, while RFC 5321 has a server clear them just as
                        // RSET does.
                        case "EHLO":
                            writer.WriteLine("250-127.0.0.1");
                            writer.WriteLine("250-AUTH LOGIN PLAIN");
                            writer.WriteLine("250 8BITMIME");
                            break;
                        case "HELO":
                            writer.WriteLine("250 127.0.0.1");
                            break;
                        // Every AUTH ends in 235, whatever mechanism is named, whatever
                        // credentials are sent and even after a "*" cancel; a server following RFC
                        // 4954 answers 504 to a mechanism it does not support, 501 to a cancel and
                        // 535 to credentials it rejects.
                        case "AUTH":
                            var parts = line.Split(' ');
                            if (parts.Length > 1 && parts[1].Equals("LOGIN", StringComparison.OrdinalIgnoreCase))
                            {
                                if (parts.Length < 3) { writer.WriteLine("334 VXNlcm5hbWU6"); reader.ReadLine(); }
                                writer.WriteLine("334 UGFzc3dvcmQ6");
                                reader.ReadLine();
                            }
                            else if (parts.Length < 3)
                            {
                                writer.WriteLine("334 ");
                                reader.ReadLine();
                            }
                            writer.WriteLine("235 2.7.0 Authentication successful");
                            break;
                        case "MAIL":
                            from = Address(line);
                            to.Clear();
                            writer.WriteLine("250 2.1.0 OK");
                            break;
                        case "RCPT":
                            if (from == null) { writer.WriteLine("503 5.5.1 MAIL first"); break; }
                            to.Add(Address(line));
                            writer.WriteLine("250 2.1.5 OK");
                            break;
                        case "DATA":
                            if (to.Count == 0) { writer.WriteLine("554 5.5.1 No valid recipients"); break; }
                            writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                            var msg = new StringBuilder();
                            msg.Append("X-Envelope-From: ").Append(from).Append("\r\n");
                            msg.Append("X-Envelope-To: ").Append(string.Join(", ", to)).Append("\r\n");
                            while ((line = reader.ReadLine()) != null && line != ".")
                                msg.Append(line.StartsWith("..") ? line.Substring(1) : line).Append("\r\n");
                            var name = $"{DateTime.Now:yyyyMMddHHmmssfff}-{Interlocked.Increment(ref count):D4}.eml";
                            File.WriteAllText(Path.Combine(dir, name + ".part"), msg.ToString(), Encoding.Latin1);
                            File.Move(Path.Combine(dir, name + ".part"), Path.Combine(dir, name));
                            Console.WriteLine($"message {name} from {from} to {string.Join(", ", to)}");
                            writer.WriteLine("250 2.0.0 OK queued as " + name);
                            from = null;
                            to.Clear();
                            break;
                        case "RSET":
                            from = null;
                            to.Clear();
                            writer.WriteLine("250 2.0.0 OK");
                            break;
                        case "NOOP":
                            writer.WriteLine("250 2.0.0 OK");
                            break;
                        case "QUIT":
                            writer.WriteLine("221 2.0.0 Bye");
                            return;
                        default:
                            writer.WriteLine("502 5.5.2 Command not recognized");
                            break;
                    }
                }
            }
        }

        // The address between angle brackets of "MAIL FROM:<a@b>" or "RCPT TO:<a@b>".
        private static string Address(string line)
        {
            int a = line.IndexOf('<'), b = line.IndexOf('>');
            return a >= 0 && b > a ? line.Substring(a + 1, b - a - 1) : line.Substring(line.IndexOf(':') + 1).Trim();
        }
    }
}
