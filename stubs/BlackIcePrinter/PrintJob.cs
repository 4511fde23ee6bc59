// Stand-in for the capture printer driver's rendering of one print job: turns a document put into
// the spool folder (an image file, a multi-page TIFF, a PDF or a plain text file) into the job's
// pages, one PDF holding them, and the group file (INI) that describes the job.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace BlackIcePrinter
{
    internal sealed class PrintJob
    {
        public const string StatusSuccess = "Printing finished successfully";
        public const string StatusFailed = "Printing failed";

        public string DocumentPath;
        public string ImageFilePath;
        public string GroupFilePath;
        public int PageCount;
        public string PrintStatus = StatusFailed;

        private List<PageImage> pages;
        private bool isPdf;

        public PrintJob(string documentPath, string outputFolder)
        {
            DocumentPath = documentPath;
            // Output names start with AAA: the client clears orphans of that prefix from this folder.
            string baseName = "AAA" + DateTime.Now.ToString("yyyyMMddHHmmssfff");
            while (File.Exists(Path.Combine(outputFolder, baseName + ".grp"))) baseName += "0";
            ImageFilePath = Path.Combine(outputFolder, baseName + ".pdf");
            GroupFilePath = Path.Combine(outputFolder, baseName + ".grp");
        }

        /// <summary>Reads the document into pages; False when it is no document the printer can print.</summary>
        public bool Render()
        {
            try
            {
                byte[] head = new byte[4];
                using (FileStream stream = File.OpenRead(DocumentPath)) stream.Read(head, 0, 4);
                if (Encoding.ASCII.GetString(head) == "%PDF")
                {
                    isPdf = true;
                    PageCount = CountPdfPages(File.ReadAllBytes(DocumentPath));
                }
                else if (string.Equals(Path.GetExtension(DocumentPath), ".txt", StringComparison.OrdinalIgnoreCase))
                {
                    pages = TextPages(File.ReadAllLines(DocumentPath));
                    PageCount = pages.Count;
                }
                else
                {
                    pages = ImagePages(DocumentPath);
                    PageCount = pages.Count;
                }
                return PageCount > 0;
            }
            catch (Exception)
            {
                PageCount = 0;
                return false;
            }
        }

        /// <summary>Writes the job's PDF; the printed document is copied when it is a PDF already.</summary>
        public void WriteImageFile()
        {
            if (isPdf) File.Copy(DocumentPath, ImageFilePath, true);
            else PdfWriter.Write(ImageFilePath, pages);
            PrintStatus = StatusSuccess;
        }

        /// <summary>The group file: a main section named after the printer, and the job's file under [Page 1].</summary>
        public void WriteGroupFile(string printerName)
        {
            StringBuilder text = new StringBuilder();
            text.Append("[").Append(printerName).Append("]\r\n");
            text.Append("Image Format=PDF\r\n");
            text.Append("Document name=").Append(Path.GetFileName(DocumentPath)).Append("\r\n");
            text.Append("Total number of pages=").Append(PageCount).Append("\r\n");
            text.Append("Print status=").Append(PrintStatus).Append("\r\n");
            text.Append("[Page 1]\r\n");
            text.Append("FileName=").Append(PrintStatus == StatusSuccess ? ImageFilePath : "").Append("\r\n");
            text.Append("TextFileName=\r\n");
            File.WriteAllText(GroupFilePath, text.ToString(), Encoding.ASCII);
        }

        private static int CountPdfPages(byte[] data)
        {
            string text = Encoding.GetEncoding(28591).GetString(data);
            int count = Regex.Matches(text, @"/Type\s*/Page(?![A-Za-z])").Count;
            return count > 0 ? count : 1;
        }

        private static List<PageImage> ImagePages(string path)
        {
            List<PageImage> result = new List<PageImage>();
            using (Image image = Image.FromFile(path))
            {
                int frames = 1;
                if (Array.IndexOf(image.FrameDimensionsList, FrameDimension.Page.Guid) >= 0)
                    frames = image.GetFrameCount(FrameDimension.Page);
                for (int i = 0; i < frames; i++)
                {
                    if (frames > 1) image.SelectActiveFrame(FrameDimension.Page, i);
                    result.Add(ToPage(image, image.HorizontalResolution, image.VerticalResolution));
                }
            }
            return result;
        }

        private static List<PageImage> TextPages(string[] lines)
        {
            // Letter paper at 100 dpi with one-inch margins.
            const int width = 850, height = 1100, margin = 100;
            List<PageImage> result = new List<PageImage>();
            using (Font font = new Font(FontFamily.GenericMonospace, 10f))
            {
                int lineHeight = (int)Math.Ceiling(font.GetHeight(100f));
                int perPage = Math.Max(1, (height - 2 * margin) / lineHeight);
                int index = 0;
                do
                {
                    using (Bitmap page = new Bitmap(width, height))
                    using (Graphics g = Graphics.FromImage(page))
                    {
                        page.SetResolution(100, 100);
                        g.Clear(Color.White);
                        for (int row = 0; row < perPage && index < lines.Length; row++, index++)
                            g.DrawString(lines[index], font, Brushes.Black, margin, margin + row * lineHeight);
                        result.Add(ToPage(page, 100, 100));
                    }
                } while (index < lines.Length);
            }
            return result;
        }

        private static PageImage ToPage(Image image, float dpiX, float dpiY)
        {
            using (Bitmap page = new Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb))
            using (MemoryStream jpeg = new MemoryStream())
            {
                using (Graphics g = Graphics.FromImage(page))
                {
                    g.Clear(Color.White);
                    g.DrawImage(image, 0, 0, image.Width, image.Height);
                }
                page.Save(jpeg, ImageFormat.Jpeg);
                return new PageImage { Jpeg = jpeg.ToArray(), Width = image.Width, Height = image.Height, DpiX = dpiX, DpiY = dpiY };
            }
        }
    }
}
