// Stand-in for Gnostice.PDFOne.PDFDocument: a PDF read as far as a plain reader can: its page
// objects (in file order), each page's size (MediaBox, else Letter) and the JPEG (DCTDecode) image
// the page draws, if any. Pages whose content is not one such image are shown blank.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace Gnostice.PDFOne
{
    public class PDFDocument
    {
        internal sealed class Page
        {
            public SizeF Size = new SizeF(612, 792);
            public byte[] Jpeg;
        }

        private readonly List<Page> pages = new List<Page>();
        private readonly byte[] data;
        private readonly string text;

        internal PDFDocument(string fileName)
        {
            data = File.ReadAllBytes(fileName);
            text = Encoding.GetEncoding(28591).GetString(data);
            if (!text.StartsWith("%PDF")) throw new FormatException(fileName + " is not a PDF document.");

            foreach (Match page in Regex.Matches(text, @"/Type\s*/Page(?![A-Za-z])"))
            {
                int start = text.LastIndexOf(" obj", page.Index, StringComparison.Ordinal);
                int end = text.IndexOf("endobj", page.Index, StringComparison.Ordinal);
                if (start < 0 || end < 0) continue;
                pages.Add(ReadPage(text.Substring(start, end - start)));
            }
            if (pages.Count == 0) pages.Add(new Page());
        }

        public int PageCount
        {
            get { return pages.Count; }
        }

        internal Page GetPage(int index)
        {
            return pages[index];
        }

        private Page ReadPage(string body)
        {
            Page page = new Page();
            Match box = Regex.Match(body, @"/MediaBox\s*\[\s*([-\d.]+)\s+([-\d.]+)\s+([-\d.]+)\s+([-\d.]+)\s*\]");
            if (box.Success)
            {
                float[] v = new float[4];
                for (int i = 0; i < 4; i++) v[i] = float.Parse(box.Groups[i + 1].Value, CultureInfo.InvariantCulture);
                page.Size = new SizeF(Math.Abs(v[2] - v[0]), Math.Abs(v[3] - v[1]));
            }
            Match xobjects = Regex.Match(body, @"/XObject\s*<<([^>]*)>>");
            if (xobjects.Success)
            {
                foreach (Match reference in Regex.Matches(xobjects.Groups[1].Value, @"(\d+)\s+0\s+R"))
                {
                    page.Jpeg = ReadJpeg(int.Parse(reference.Groups[1].Value));
                    if (page.Jpeg != null) break;
                }
            }
            return page;
        }

        /// <summary>The stream bytes of object number when it is a DCTDecode image, else null.</summary>
        private byte[] ReadJpeg(int number)
        {
            Match obj = Regex.Match(text, @"(?<![\d])" + number + @"\s+0\s+obj\b");
            if (!obj.Success) return null;
            int streamAt = text.IndexOf("stream", obj.Index, StringComparison.Ordinal);
            int endAt = text.IndexOf("endobj", obj.Index, StringComparison.Ordinal);
            if (streamAt < 0 || (endAt >= 0 && endAt < streamAt)) return null;
            string dictionary = text.Substring(obj.Index, streamAt - obj.Index);
            if (!dictionary.Contains("/Image") || !dictionary.Contains("/DCTDecode")) return null;

            int length;
            Match direct = Regex.Match(dictionary, @"/Length\s+(\d+)(?!\s+\d+\s+R)");
            Match indirect = Regex.Match(dictionary, @"/Length\s+(\d+)\s+0\s+R");
            if (indirect.Success)
            {
                Match value = Regex.Match(text, @"(?<![\d])" + indirect.Groups[1].Value + @"\s+0\s+obj\s*(\d+)");
                if (!value.Success) return null;
                length = int.Parse(value.Groups[1].Value);
            }
            else if (direct.Success) length = int.Parse(direct.Groups[1].Value);
            else return null;

            int begin = streamAt + "stream".Length;
            if (begin < data.Length && data[begin] == '\r') begin++;
            if (begin < data.Length && data[begin] == '\n') begin++;
            if (begin + length > data.Length) return null;
            byte[] jpeg = new byte[length];
            Array.Copy(data, begin, jpeg, 0, length);
            return jpeg;
        }
    }
}
