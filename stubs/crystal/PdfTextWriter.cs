// Part of the stand-in for the SAP Crystal Reports runtime: a minimal PDF 1.4 writer for plain
// text lines in Helvetica on Letter pages, breaking long lines and starting new pages as needed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace CrystalDecisions.CrystalReports.Engine
{
    /// <summary>
    /// Collects text into per-page content streams and assembles them into one PDF file. Line cuts
    /// text into chunks of 118 characters ((612 - 80) / 4.48, truncated). Write lowers the cursor y
    /// by at least Leading and starts a new page when that would pass the bottom margin, so blank
    /// lines still take space. ToArray numbers the catalog 1, the page tree 2 and the font 3, then
    /// page i as 4 + 2i with its content as 5 + 2i, and records each object's byte offset for the
    /// xref table.
    /// </summary>
    internal class PdfTextWriter
    {
        private const double PageWidth = 612, PageHeight = 792, Margin = 40;
        private const double FontSize = 8, HeadingSize = 11, Leading = 10;
        // Helvetica glyphs average a little over half the font size, so this many characters of
        // body text fit between the margins.
        private static readonly int CharsPerLine = (int)((PageWidth - 2 * Margin) / (FontSize * 0.56));

        private readonly List<StringBuilder> pages = new List<StringBuilder>();
        private StringBuilder page;
        private double y;

        public void Heading(string text)
        {
            Write(text ?? "", HeadingSize);
        }

        public void Line(string text)
        {
            text = text ?? "";
            if (text.Length == 0)
            {
                Write("", FontSize);
                return;
            }
            for (int i = 0; i < text.Length; i += CharsPerLine)
                Write(text.Substring(i, Math.Min(CharsPerLine, text.Length - i)), FontSize);
        }

        private void Write(string text, double size)
        {
            double step = Math.Max(Leading, size + 2);
            if (page == null || y - step < Margin)
            {
                page = new StringBuilder();
                pages.Add(page);
                y = PageHeight - Margin;
            }
            y -= step;
            if (text.Length == 0)
                return;
            page.Append("BT /F1 ").Append(Num(size)).Append(" Tf ")
                .Append(Num(Margin)).Append(' ').Append(Num(y)).Append(" Td (")
                .Append(Escape(text)).Append(") Tj ET\n");
        }

        public byte[] ToArray()
        {
            if (pages.Count == 0)
                pages.Add(new StringBuilder());

            var objects = new List<string>();
            // 1 catalog, 2 page tree, 3 font, then a page and its content per page.
            var kids = new StringBuilder();
            for (int i = 0; i < pages.Count; i++)
                kids.Append(4 + 2 * i).Append(" 0 R ");
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
            objects.Add("<< /Type /Pages /Kids [" + kids.ToString().TrimEnd() + "] /Count " + pages.Count + " >>");
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            for (int i = 0; i < pages.Count; i++)
            {
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + Num(PageWidth) + " " + Num(PageHeight) +
                            "] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (5 + 2 * i) + " 0 R >>");
                string content = pages[i].ToString();
                objects.Add("<< /Length " + content.Length + " >>\nstream\n" + content + "endstream");
            }

            var ascii = Encoding.ASCII;
            using (var ms = new MemoryStream())
            {
                var offsets = new List<long>();
                Action<string> put = s => { var b = ascii.GetBytes(s); ms.Write(b, 0, b.Length); };
                put("%PDF-1.4\n");
                for (int i = 0; i < objects.Count; i++)
                {
                    offsets.Add(ms.Position);
                    put((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
                }
                long xref = ms.Position;
                var sb = new StringBuilder();
                sb.Append("xref\n0 ").Append(objects.Count + 1).Append('\n');
                sb.Append("0000000000 65535 f \n");
                foreach (long o in offsets)
                    sb.Append(o.ToString("D10", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
                sb.Append("trailer\n<< /Size ").Append(objects.Count + 1).Append(" /Root 1 0 R >>\n");
                sb.Append("startxref\n").Append(xref).Append("\n%%EOF\n");
                put(sb.ToString());
                return ms.ToArray();
            }
        }

        // Text goes out as WinAnsi: Latin-1 characters as octal escapes, others as "?".
        private static string Escape(string text)
        {
            var sb = new StringBuilder(text.Length);
            foreach (char c in text)
            {
                if (c == '\\' || c == '(' || c == ')')
                    sb.Append('\\').Append(c);
                else if (c >= ' ' && c < 127)
                    sb.Append(c);
                else if (c >= 160 && c < 256)
                    sb.Append('\\').Append(Convert.ToString(c, 8).PadLeft(3, '0'));
                else if (c == '\t')
                    sb.Append(' ');
                else
                    sb.Append('?');
            }
            return sb.ToString();
        }

        private static string Num(double v)
        {
            return v.ToString("0.##", CultureInfo.InvariantCulture);
        }
    }
}
