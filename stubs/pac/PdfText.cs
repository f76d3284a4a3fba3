// Part of the stand-in for the e-invoice stamping web service: a minimal PDF 1.4 of text lines in
// Helvetica on Letter pages, for generarPDF.
using System.Globalization;
using System.Text;

namespace PacStub
{
    /// <summary>
    /// Text is cut into 120-character chunks. Write lowers y by at least 10 points and opens a page
    /// when that would pass the 40-point bottom margin. ToArray numbers the catalog 1, the page
    /// tree 2 and the font 3, then page i as 4 + 2i and its content as 5 + 2i, recording each
    /// object's byte offset for the xref table.
    /// </summary>
    public class PdfText
    {
        private const double Width = 612, Height = 792, Margin = 40, Size = 8, Leading = 10;
        private const int PerLine = 120;
        private readonly List<StringBuilder> pages = new List<StringBuilder>();
        private double y;

        public void Heading(string text) => Write(text, 11);

        public void Line(string text)
        {
            if (text.Length == 0) { Write("", Size); return; }
            for (int i = 0; i < text.Length; i += PerLine)
                Write(text.Substring(i, Math.Min(PerLine, text.Length - i)), Size);
        }

        private void Write(string text, double size)
        {
            double step = Math.Max(Leading, size + 2);
            if (pages.Count == 0 || y - step < Margin)
            {
                pages.Add(new StringBuilder());
                y = Height - Margin;
            }
            y -= step;
            if (text.Length > 0)
                pages[^1].Append($"BT /F1 {N(size)} Tf {N(Margin)} {N(y)} Td ({Escape(text)}) Tj ET\n");
        }

        public byte[] ToArray()
        {
            if (pages.Count == 0) pages.Add(new StringBuilder());
            var objects = new List<string>
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select((_, i) => (4 + 2 * i) + " 0 R")) + "] /Count " + pages.Count + " >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"
            };
            for (int i = 0; i < pages.Count; i++)
            {
                objects.Add($"<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {N(Width)} {N(Height)}] /Resources << /Font << /F1 3 0 R >> >> /Contents {5 + 2 * i} 0 R >>");
                var content = pages[i].ToString();
                objects.Add($"<< /Length {content.Length} >>\nstream\n{content}endstream");
            }
            var ms = new MemoryStream();
            var offsets = new List<long>();
            void Put(string s) => ms.Write(Encoding.Latin1.GetBytes(s));
            Put("%PDF-1.4\n");
            for (int i = 0; i < objects.Count; i++)
            {
                offsets.Add(ms.Position);
                Put($"{i + 1} 0 obj\n{objects[i]}\nendobj\n");
            }
            long xref = ms.Position;
            var sb = new StringBuilder($"xref\n0 {objects.Count + 1}\n0000000000 65535 f \n");
            foreach (var o in offsets) sb.Append(o.ToString("D10", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
            sb.Append($"trailer\n<< /Size {objects.Count + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
            Put(sb.ToString());
            return ms.ToArray();
        }

        // WinAnsi text: Latin-1 as octal escapes, anything else as "?".
        private static string Escape(string text)
        {
            var sb = new StringBuilder();
            foreach (char c in text)
            {
                if (c == '\\' || c == '(' || c == ')') sb.Append('\\').Append(c);
                else if (c >= ' ' && c < 127) sb.Append(c);
                else if (c >= 160 && c < 256) sb.Append('\\').Append(Convert.ToString(c, 8).PadLeft(3, '0'));
                else sb.Append('?');
            }
            return sb.ToString();
        }

        private static string N(double v) => v.ToString("0.##", CultureInfo.InvariantCulture);
    }
}
