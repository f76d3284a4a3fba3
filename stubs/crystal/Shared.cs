// Stands in for CrystalDecisions.Shared of the SAP Crystal Reports runtime: the export settings
// and the open option that the callers set. Only PDF to a disk file or a stream is produced.
namespace CrystalDecisions.Shared
{
    public enum OpenReportMethod
    {
        OpenReportByTempCopy = 1
    }

    public enum ExportFormatType
    {
        PortableDocFormat = 5
    }

    public enum ExportDestinationType
    {
        DiskFile = 1
    }

    public class DiskFileDestinationOptions
    {
        public string DiskFileName { get; set; }
    }

    // Carries no settings: the PDF written here has none to choose.
    public class PdfRtfWordFormatOptions
    {
    }

    public class ExportOptions
    {
        public ExportDestinationType ExportDestinationType { get; set; }
        public ExportFormatType ExportFormatType { get; set; }
        public object DestinationOptions { get; set; }
        public object FormatOptions { get; set; }
    }
}
