// Stand-in for DTI.ImageMan.Twain.TwainControl (a TWAIN scanner, a device). Its sources are the
// subfolders of the folder named by the ScannerFolder setting (DTI.ImageMan.Twain.dll.config);
// ScanPage feeds the image files of the current source one page at a time (each frame of a
// multi-page TIFF is a page), in name order, up to MaxPages, then returns null. CloseSource puts
// the pages back in the feeder.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace DTI.ImageMan.Twain
{
    public class TwainControl
    {
        private static readonly string[] ImageExtensions = { ".bmp", ".gif", ".jpg", ".jpeg", ".png", ".tif", ".tiff" };

        private readonly Dictionary<Capabilities, object> capabilities = new Dictionary<Capabilities, object>();
        private Identity currentSource;
        private Queue<string> feeder;
        private int delivered;

        public int MaxPages { get; set; } = -1;
        public IntPtr DisplayHandle { get; set; }
        public string AppName { get; set; }
        public UserInterfaces UserInterface { get; set; }
        public bool ShowIndicators { get; set; }
        public PaperSizes PaperSize { get; set; }
        public PixelTypes PixelType { get; set; }
        public int Resolution { get; set; }
        public TwainError LastError { get; private set; } = new TwainError("");

        /// <summary>The scanner folder named in the settings, relative to this assembly's folder.</summary>
        public static string ScannerFolder
        {
            get
            {
                string location = typeof(TwainControl).Assembly.Location;
                string folder = "scanner";
                try
                {
                    KeyValueConfigurationElement entry = ConfigurationManager.OpenExeConfiguration(location).AppSettings.Settings["ScannerFolder"];
                    if (entry != null && entry.Value.Length > 0) folder = entry.Value;
                }
                catch (ConfigurationErrorsException)
                {
                }
                return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(location), folder));
            }
        }

        public List<Identity> Sources
        {
            get
            {
                List<Identity> sources = new List<Identity>();
                if (Directory.Exists(ScannerFolder))
                {
                    string[] folders = Directory.GetDirectories(ScannerFolder);
                    Array.Sort(folders, StringComparer.Ordinal);
                    foreach (string folder in folders) sources.Add(new Identity(folder));
                }
                return sources;
            }
        }

        public Identity CurrentSource
        {
            get { return currentSource; }
            set
            {
                currentSource = value;
                CloseSource();
            }
        }

        /// <summary>Sets a capability on the open source; False (with LastError) when no source can be opened.</summary>
        public bool NegotiateCapability(Capabilities capability, object value)
        {
            if (OpenSource() == null) return false;
            capabilities[capability] = value;
            return true;
        }

        /// <summary>The next page of the current source, or null when the feeder is empty or MaxPages were given.</summary>
        public Image ScanPage()
        {
            if (OpenSource() == null) return null;
            if ((MaxPages > 0 && delivered >= MaxPages) || feeder.Count == 0) return null;
            string page = feeder.Dequeue();
            string[] parts = page.Split('|');
            try
            {
                Bitmap result = LoadFrame(parts[0], int.Parse(parts[1]));
                delivered++;
                return result;
            }
            catch (Exception ex)
            {
                LastError = new TwainError(ex.Message);
                return null;
            }
        }

        public void CloseSource()
        {
            feeder = null;
            delivered = 0;
        }

        private Identity OpenSource()
        {
            if (currentSource == null)
            {
                List<Identity> sources = Sources;
                if (sources.Count == 0)
                {
                    LastError = new TwainError("No scanner source in " + ScannerFolder);
                    return null;
                }
                currentSource = sources[0];
            }
            if (feeder == null)
            {
                if (!Directory.Exists(currentSource.Folder))
                {
                    LastError = new TwainError("Scanner source " + currentSource.ProductName + " is not connected");
                    return null;
                }
                feeder = new Queue<string>();
                string[] files = Directory.GetFiles(currentSource.Folder);
                Array.Sort(files, StringComparer.Ordinal);
                foreach (string file in files)
                {
                    if (Array.IndexOf(ImageExtensions, Path.GetExtension(file).ToLowerInvariant()) < 0) continue;
                    int frames = 1;
                    try
                    {
                        using (Image image = Image.FromFile(file))
                            if (Array.IndexOf(image.FrameDimensionsList, FrameDimension.Page.Guid) >= 0)
                                frames = image.GetFrameCount(FrameDimension.Page);
                    }
                    catch (Exception)
                    {
                        continue;
                    }
                    for (int i = 0; i < frames; i++) feeder.Enqueue(file + "|" + i);
                }
            }
            return currentSource;
        }

        /// <summary>Reads one page with the negotiated pixel type and resolution.</summary>
        private Bitmap LoadFrame(string file, int frame)
        {
            using (Image image = Image.FromFile(file))
            {
                if (frame > 0) image.SelectActiveFrame(FrameDimension.Page, frame);
                Bitmap page = new Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb);
                using (Graphics g = Graphics.FromImage(page))
                {
                    g.Clear(Color.White);
                    g.DrawImage(image, 0, 0, image.Width, image.Height);
                }
                if (PixelType == PixelTypes.BitonalOneBitPerPixel) Threshold(page);

                float dpiX = Dpi(Capabilities.XResolution, image.HorizontalResolution);
                float dpiY = Dpi(Capabilities.YResolution, image.VerticalResolution);
                page.SetResolution(dpiX, dpiY);
                return page;
            }
        }

        private float Dpi(Capabilities axis, float fallback)
        {
            object value;
            if (capabilities.TryGetValue(axis, out value)) return Convert.ToSingle(value);
            if (Resolution > 0) return Resolution;
            return fallback > 0 ? fallback : 96;
        }

        /// <summary>Black and white: each pixel becomes black or white by its brightness.</summary>
        private static void Threshold(Bitmap page)
        {
            Rectangle all = new Rectangle(0, 0, page.Width, page.Height);
            BitmapData data = page.LockBits(all, ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb);
            byte[] pixels = new byte[data.Stride * data.Height];
            System.Runtime.InteropServices.Marshal.Copy(data.Scan0, pixels, 0, pixels.Length);
            for (int y = 0; y < data.Height; y++)
            {
                for (int x = 0; x < data.Width; x++)
                {
                    int i = y * data.Stride + x * 3;
                    byte bw = (pixels[i] + pixels[i + 1] + pixels[i + 2]) / 3 < 128 ? (byte)0 : (byte)255;
                    pixels[i] = pixels[i + 1] = pixels[i + 2] = bw;
                }
            }
            System.Runtime.InteropServices.Marshal.Copy(pixels, 0, data.Scan0, pixels.Length);
            page.UnlockBits(data);
        }
    }
}
