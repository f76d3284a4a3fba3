// Stands in for the Windows Script Host's WScript.Shell COM object and its shortcut object. With
// no COM here, Microsoft.VisualBasic's CreateObject finds this class by its ProgId in the dlls
// beside the program. A shortcut's Save writes, at the .lnk path, a plain text record of what it
// was given, one "Name=value" line per property.
using System.IO;
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [ProgId("WScript.Shell")]
    public class WshShell
    {
        public WshShortcut CreateShortcut(string PathLink)
        {
            return new WshShortcut(PathLink);
        }
    }

    public class WshShortcut
    {
        private readonly string pathLink;

        public WshShortcut(string PathLink)
        {
            pathLink = PathLink;
        }

        public string FullName { get { return pathLink; } }
        public string TargetPath { get; set; }
        public string WorkingDirectory { get; set; }
        public string IconLocation { get; set; }
        public int WindowStyle { get; set; }

        public void Save()
        {
            File.WriteAllText(pathLink,
                "TargetPath=" + TargetPath + "\r\n" +
                "WorkingDirectory=" + WorkingDirectory + "\r\n" +
                "IconLocation=" + IconLocation + "\r\n" +
                "WindowStyle=" + WindowStyle + "\r\n");
        }
    }
}
