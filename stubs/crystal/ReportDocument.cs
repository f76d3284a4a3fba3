// Stands in for CrystalDecisions.CrystalReports.Engine.ReportDocument of the SAP Crystal Reports
// runtime. The .rpt layout is not read: Load checks and remembers the file, SetDataSource keeps the
// table, SetParameterValue keeps the values, and exporting writes a plain PDF that lists the
// report name, the parameter values and every row of the data source and of its subreports.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : IDisposable
    {
        private string fileName;
        private readonly string subreportName;
        private DataTable dataSource;
        private readonly List<KeyValuePair<string, object>> parameters = new List<KeyValuePair<string, object>>();
        private readonly Subreports subreports;

        public ReportDocument()
        {
            subreports = new Subreports();
            PrintOptions = new PrintOptions();
            ExportOptions = new ExportOptions();
        }

        internal ReportDocument(string name) : this()
        {
            subreportName = name;
        }

        internal string SubreportName => subreportName;

        public PrintOptions PrintOptions { get; }

        public ExportOptions ExportOptions { get; }

        public Subreports Subreports => subreports;

        public void Load(string filename)
        {
            if (string.IsNullOrEmpty(filename) || !File.Exists(filename))
                throw new FileNotFoundException("Load report failed: " + filename, filename);
            fileName = filename;
        }

        /// <summary>
        /// The open method is ignored here, while the real runtime uses it to choose how the file
        /// is opened, such as through a temporary copy.
        /// </summary>
        public void Load(string filename, OpenReportMethod openMethod)
        {
            Load(filename);
        }

        public void SetDataSource(DataTable table)
        {
            dataSource = table;
        }

        // A value set twice keeps its first place in the list with the new value.
        public void SetParameterValue(string name, object val)
        {
            int i = parameters.FindIndex(p => string.Equals(p.Key, name, StringComparison.OrdinalIgnoreCase));
            if (i >= 0)
                parameters[i] = new KeyValuePair<string, object>(name, val);
            else
                parameters.Add(new KeyValuePair<string, object>(name, val));
        }

        public void Export()
        {
            if (ExportOptions.ExportDestinationType != ExportDestinationType.DiskFile)
                throw new NotSupportedException("Only disk file export is supported.");
            var dest = ExportOptions.DestinationOptions as DiskFileDestinationOptions;
            if (dest == null || string.IsNullOrEmpty(dest.DiskFileName))
                throw new InvalidOperationException("No disk file name was set for the export.");
            ExportToDisk(ExportOptions.ExportFormatType, dest.DiskFileName);
        }

        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            File.WriteAllBytes(fileName, Render(formatType));
        }

        public Stream ExportToStream(ExportFormatType formatType)
        {
            return new MemoryStream(Render(formatType), false);
        }

        public void Close()
        {
            fileName = null;
            dataSource = null;
            parameters.Clear();
            subreports.Clear();
        }

        public void Dispose()
        {
            Close();
        }

        private byte[] Render(ExportFormatType formatType)
        {
            // Any format but PDF throws here, while the real runtime also exports formats such as
            // Word, Excel and rich text.
            if (formatType != ExportFormatType.PortableDocFormat)
                throw new NotSupportedException("Only PDF export is supported.");
            if (fileName == null)
                throw new InvalidOperationException("The report has not been loaded.");

            var pdf = new PdfTextWriter();
            pdf.Heading(Path.GetFileNameWithoutExtension(fileName));
            WriteContent(pdf);
            return pdf.ToArray();
        }

        private void WriteContent(PdfTextWriter pdf)
        {
            if (parameters.Count > 0)
            {
                pdf.Line("");
                foreach (var p in parameters)
                    pdf.Line(p.Key + ": " + CellText(p.Value));
            }
            if (dataSource != null)
                WriteTable(pdf, dataSource);
            foreach (var sub in subreports.Loaded)
            {
                pdf.Line("");
                pdf.Heading("Subreport " + sub.SubreportName);
                sub.WriteContent(pdf);
            }
        }

        private static void WriteTable(PdfTextWriter pdf, DataTable table)
        {
            pdf.Line("");
            pdf.Line(table.TableName + " (" + table.Rows.Count.ToString(CultureInfo.InvariantCulture) + " rows)");
            var cells = new string[table.Columns.Count];
            for (int c = 0; c < table.Columns.Count; c++)
                cells[c] = table.Columns[c].ColumnName;
            pdf.Line(string.Join(" | ", cells));
            foreach (DataRow row in table.Rows)
            {
                if (row.RowState == DataRowState.Deleted)
                    continue;
                for (int c = 0; c < table.Columns.Count; c++)
                    cells[c] = CellText(row[c]);
                pdf.Line(string.Join(" | ", cells));
            }
        }

        private static string CellText(object value)
        {
            if (value == null || value is DBNull)
                return "";
            if (value is byte[] bytes)
                return "[" + bytes.Length.ToString(CultureInfo.InvariantCulture) + " bytes]";
            if (value is DateTime d)
                return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            if (value is IFormattable f)
                return f.ToString(null, CultureInfo.InvariantCulture);
            return value.ToString().TrimEnd();
        }
    }

    // Subreports by name, as the report's Subreports(name). A subreport is created the first time
    // its name is asked for and is printed after the main report's data.
    public class Subreports
    {
        private readonly List<ReportDocument> items = new List<ReportDocument>();

        internal Subreports()
        {
        }

        public ReportDocument this[string name]
        {
            get
            {
                var found = items.Find(r => string.Equals(r.SubreportName, name, StringComparison.OrdinalIgnoreCase));
                if (found == null)
                {
                    found = new ReportDocument(name);
                    items.Add(found);
                }
                return found;
            }
        }

        internal IEnumerable<ReportDocument> Loaded => items;

        internal void Clear() => items.Clear();
    }

    // The printer is only remembered: nothing here prints.
    public class PrintOptions
    {
        public string PrinterName { get; set; }
    }
}
