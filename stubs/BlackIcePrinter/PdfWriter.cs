// Stand-in for the capture printer driver's PDF output: writes one PDF whose every page is one
// JPEG image (DCTDecode), sized from the image's resolution.
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace BlackIcePrinter
{
    /// <summary>One printed page: the JPEG bytes and the page's size in pixels and dots per inch.</summary>
    public sealed class PageImage
    {
        public byte[] Jpeg;
        public int Width;
        public int Height;
        public float DpiX;
        public float DpiY;
    }

    internal static class PdfWriter
    {
        public static void Write(string path, IList<PageImage> pages)
        {
            using (FileStream stream = new FileStream(path, FileMode.Create, FileAccess.Write))
            {
                List<long> offsets = new List<long>();
                Ascii(stream, "%PDF-1.4\n");

                // Objects: 1 catalog, 2 page tree, then per page: page, contents, image.
                StringBuilder kids = new StringBuilder();
                for (int i = 0; i < pages.Count; i++) kids.Append(3 + i * 3).Append(" 0 R ");

                Begin(stream, offsets);
                Ascii(stream, "<< /Type /Catalog /Pages 2 0 R >>\nendobj\n");
                Begin(stream, offsets);
                Ascii(stream, "<< /Type /Pages /Kids [" + kids + "] /Count " + pages.Count + " >>\nendobj\n");

                for (int i = 0; i < pages.Count; i++)
                {
                    PageImage page = pages[i];
                    int pageObj = 3 + i * 3;
                    string w = Points(page.Width, page.DpiX);
                    string h = Points(page.Height, page.DpiY);
                    string content = "q " + w + " 0 0 " + h + " 0 0 cm /Im0 Do Q\n";

                    Begin(stream, offsets);
                    Ascii(stream, "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + w + " " + h + "] /Resources << /XObject << /Im0 "
                        + (pageObj + 2) + " 0 R >> >> /Contents " + (pageObj + 1) + " 0 R >>\nendobj\n");
                    Begin(stream, offsets);
                    Ascii(stream, "<< /Length " + content.Length + " >>\nstream\n" + content + "endstream\nendobj\n");
                    Begin(stream, offsets);
                    Ascii(stream, "<< /Type /XObject /Subtype /Image /Width " + page.Width + " /Height " + page.Height
                        + " /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode /Length " + page.Jpeg.Length + " >>\nstream\n");
                    stream.Write(page.Jpeg, 0, page.Jpeg.Length);
                    Ascii(stream, "\nendstream\nendobj\n");
                }

                long xref = stream.Position;
                StringBuilder table = new StringBuilder();
                table.Append("xref\n0 ").Append(offsets.Count + 1).Append("\n0000000000 65535 f \n");
                foreach (long offset in offsets) table.Append(offset.ToString("0000000000")).Append(" 00000 n \n");
                table.Append("trailer\n<< /Size ").Append(offsets.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
                Ascii(stream, table.ToString());
            }
        }

        private static void Begin(Stream stream, List<long> offsets)
        {
            offsets.Add(stream.Position);
            Ascii(stream, offsets.Count + " 0 obj\n");
        }

        private static string Points(int pixels, float dpi)
        {
            if (dpi <= 0) dpi = 96;
            return (pixels * 72f / dpi).ToString("0.##", CultureInfo.InvariantCulture);
        }

        private static void Ascii(Stream stream, string text)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(text);
            stream.Write(bytes, 0, bytes.Length);
        }
    }
}
