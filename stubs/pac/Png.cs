// Part of the stand-in for the e-invoice stamping web service: the stamp's QR code as a PNG image
// (8-bit greyscale, four pixels a module, with the quiet zone).
using System.IO.Compression;
using System.Text;
using ZXing;
using ZXing.QrCode;

namespace PacStub
{
    /// <summary>
    /// Qr paints each module as a 4x4 pixel block, each row led by a zero filter byte, then
    /// deflates the rows into IDAT between IHDR and IEND; every chunk ends with the CRC-32 of its
    /// type and data.
    /// </summary>
    public static class Png
    {
        private const int Scale = 4;

        public static byte[] Qr(string text)
        {
            var m = new QRCodeWriter().encode(text, BarcodeFormat.QR_CODE, 0, 0);
            int w = m.Width * Scale, h = m.Height * Scale;
            var raw = new MemoryStream();
            for (int y = 0; y < h; y++)
            {
                raw.WriteByte(0); // filter: none
                for (int x = 0; x < w; x++)
                    raw.WriteByte(m[x / Scale, y / Scale] ? (byte)0 : (byte)255);
            }
            var png = new MemoryStream();
            png.Write(new byte[] { 137, 80, 78, 71, 13, 10, 26, 10 });
            var ihdr = new MemoryStream();
            BigEndian(ihdr, w);
            BigEndian(ihdr, h);
            ihdr.Write(new byte[] { 8, 0, 0, 0, 0 }); // depth 8, greyscale, deflate, no filter set, no interlace
            Chunk(png, "IHDR", ihdr.ToArray());
            var idat = new MemoryStream();
            using (var z = new ZLibStream(idat, CompressionLevel.Optimal, true))
                z.Write(raw.ToArray());
            Chunk(png, "IDAT", idat.ToArray());
            Chunk(png, "IEND", Array.Empty<byte>());
            return png.ToArray();
        }

        private static void Chunk(Stream s, string type, byte[] data)
        {
            BigEndian(s, data.Length);
            var td = Encoding.ASCII.GetBytes(type).Concat(data).ToArray();
            s.Write(td);
            BigEndian(s, (int)Crc(td));
        }

        private static void BigEndian(Stream s, int v)
        {
            s.WriteByte((byte)(v >> 24)); s.WriteByte((byte)(v >> 16)); s.WriteByte((byte)(v >> 8)); s.WriteByte((byte)v);
        }

        private static uint Crc(byte[] data)
        {
            uint c = 0xFFFFFFFF;
            foreach (var b in data)
            {
                c ^= b;
                for (int k = 0; k < 8; k++)
                    c = (c & 1) != 0 ? 0xEDB88320 ^ (c >> 1) : c >> 1;
            }
            return c ^ 0xFFFFFFFF;
        }
    }
}
