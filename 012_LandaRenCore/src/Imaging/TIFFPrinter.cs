/*
 * Prints a multi-page TIFF to a named printer, one frame per printed page. Print looks up matching
 * printer settings, loads the image and its first frame dimension, then starts a PrintDocument.
 * The PrintPage handler draws the frame at pageNum, advances it, and asks for more pages until the
 * last frame. After the last frame it resets pageNum and disposes the image, so each Print call
 * reloads the file.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;

namespace LandaRen.Core.Imaging
{
    public class TIFFPrinter : IDisposable
    {
        private PrintDocument printDoc;
        private Image tiffImage;
        private FrameDimension frameDimension;
        /// <summary>
        /// Next frame to print, 0-based; reset to 0 after the last page.
        /// </summary>
        private int pageNum;
        private bool disposed;
        /// <summary>
        /// Set by GetPrinterSettings only when an installed printer matches; used only to copy the
        /// paper source.
        /// </summary>
        PrinterSettings printerSettings;
        public void Print(string tiffPath, string printerName)
        {
            printDoc = new PrintDocument();

            GetPrinterSettings(printerName);

            tiffImage = Image.FromFile(tiffPath);
            frameDimension = new FrameDimension(tiffImage.FrameDimensionsList[0]);

            printDoc.PrintPage += PrintPage;
            printDoc.PrinterSettings.PrinterName = printerName;
            printDoc.OriginAtMargins = false;
            printDoc.Print();
        }

        /// <summary>
        /// Uses an exact, case-sensitive name match, unlike the lookup Print uses. PrinterIsValid
        /// is set only when the printer is found and is left unchanged otherwise.
        /// </summary>
        public static bool PrinterExists(string PrinterName, ref bool PrinterIsValid)
        {
            foreach (string prntName in PrinterSettings.InstalledPrinters)
            {
                if (prntName == PrinterName)
                {
                    var pSet = new PrinterSettings();
                    pSet.PrinterName = prntName;
                    PrinterIsValid = pSet.IsValid;
                    return true;
                }
            }
            return false;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                try
                {
                    if (tiffImage != null)
                    {
                        tiffImage.Dispose();
                        tiffImage = null;
                    }
                }
                catch
                {
                }

                if (printDoc != null)
                {
                    printDoc.Dispose();
                    printDoc = null;
                }
            }

            disposed = true;
        }

        private void PrintPage(object sender, PrintPageEventArgs e)
        {
            try
            {
                // This fails when no installed printer matched the name, because printerSettings
                // is then null; the empty catch keeps the page's own paper source.
                e.PageSettings.PaperSource = printerSettings.DefaultPageSettings.PaperSource;
            }
            catch (Exception)
            {
            }

            tiffImage.SelectActiveFrame(frameDimension, pageNum);
            var imgRect = new Rectangle(0, 0, tiffImage.Width, tiffImage.Height);
            Rectangle destRect;

            // Wider images are scaled to the printable width with their aspect ratio kept: 2000 x
            // 1000 pixels on an 800-unit width gives 800 x 400. Other images, including square
            // ones, are stretched to the whole printable area.
            if (imgRect.Width > imgRect.Height)
            {
                // landscape orientation
                destRect = new Rectangle(0, 0, (int)e.PageSettings.PrintableArea.Width, (int)(e.PageSettings.PrintableArea.Width * imgRect.Height / imgRect.Width));
            }
            else
            {
                // portrait orientation
                destRect = new Rectangle(0, 0, (int)e.PageSettings.PrintableArea.Width, (int)e.PageSettings.PrintableArea.Height);
            }
            e.Graphics.DrawImage(tiffImage, destRect, imgRect, GraphicsUnit.Pixel);
            pageNum++;

            if (pageNum < tiffImage.GetFrameCount(frameDimension))
            {
                e.HasMorePages = true;
            }
            else
            {
                pageNum = 0;
                if (tiffImage != null)
                {
                    tiffImage.Dispose();
                    tiffImage = null;
                }
                printerSettings = null;
            }
        }

        /// <summary>
        /// Matches installed printer names without regard to case. The first match wins, and
        /// nothing is set when none match.
        /// </summary>
        private void GetPrinterSettings(string printerName)
        {
            foreach (var prnt in PrinterSettings.InstalledPrinters)
            {
                if (prnt.ToString().ToUpper() == printerName.ToUpper())
                {
                    printerSettings = new PrinterSettings();
                    printerSettings.PrinterName = prnt.ToString();
                    break;
                }
            }
        }
    }
}
