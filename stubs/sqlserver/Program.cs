// Stands in for Microsoft SQL Server: a TDS server on 127.0.0.1 that runs T-SQL on SQLite files.
// Usage: sqlserver --port N --data DIR [--init script.sql ...]
using System.Net;
using System.Net.Sockets;
using System.Text;
using SqlServerStub;

Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
int port = 1433;
string data = "data";
var inits = new List<string>();
for (int i = 0; i < args.Length - 1; i++)
    switch (args[i])
    {
        case "--port": port = int.Parse(args[++i]); break;
        case "--data": data = args[++i]; break;
        case "--init": inits.Add(args[++i]); break;
    }
var server = new Server(Path.GetFullPath(data));
foreach (var f in inits)
{
    using var s = new Session(server, "master", new TokenWriter());
    s.Script(File.ReadAllText(f));
}
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, data in {server.Dir}");
while (true)
{
    var client = listener.AcceptTcpClient();
    client.NoDelay = true;
    new Thread(() => new TdsConnection(server, client).Run()) { IsBackground = true }.Start();
}
