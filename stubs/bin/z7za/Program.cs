// Stands in for z7za.exe, the 7-Zip console program that the code starts from its own folder.
// Runs Debian's 7za (p7zip-full) with the same arguments, Windows path separators turned into
// '/', sharing this process's input and output, and ends with 7za's exit code.
using System.Diagnostics;
using System.Linq;

static class Program
{
    static int Main(string[] args)
    {
        var start = new ProcessStartInfo("7za", string.Join(" ", args.Select(a => "\"" + a.Replace('\\', '/').Replace("\"", "\\\"") + "\"")))
        {
            UseShellExecute = false
        };
        using (var p = Process.Start(start))
        {
            p.WaitForExit();
            return p.ExitCode;
        }
    }
}
