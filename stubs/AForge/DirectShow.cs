// Stand-in for AForge.Video.DirectShow (video input devices, a camera). The devices are the image
// files of the folder named by the CameraFolder setting (AForge.Video.dll.config); a device's
// moniker is its file's path, and its frames are that image with the capture time drawn on it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Threading;

namespace AForge.Video.DirectShow
{
    public static class FilterCategory
    {
        public static readonly Guid VideoInputDevice = new Guid("860BB310-5D01-11D0-BD3B-00A0C911CE86");
    }

    public class FilterInfo
    {
        internal FilterInfo(string monikerString)
        {
            MonikerString = monikerString;
            Name = Path.GetFileNameWithoutExtension(monikerString);
        }

        public string Name { get; private set; }
        public string MonikerString { get; private set; }
    }

    public class FilterInfoCollection : IEnumerable
    {
        private static readonly string[] ImageExtensions = { ".bmp", ".gif", ".jpg", ".jpeg", ".png", ".tif", ".tiff" };
        private readonly List<FilterInfo> filters = new List<FilterInfo>();

        /// <summary>The devices of a category; only video input devices exist here.</summary>
        public FilterInfoCollection(Guid category)
        {
            string folder = CameraFolder;
            if (category != FilterCategory.VideoInputDevice || !Directory.Exists(folder)) return;
            string[] files = Directory.GetFiles(folder);
            Array.Sort(files, StringComparer.Ordinal);
            foreach (string file in files)
                if (Array.IndexOf(ImageExtensions, Path.GetExtension(file).ToLowerInvariant()) >= 0)
                    filters.Add(new FilterInfo(file));
        }

        public static string CameraFolder
        {
            get
            {
                string location = typeof(FilterInfoCollection).Assembly.Location;
                string folder = "camera";
                try
                {
                    KeyValueConfigurationElement entry = ConfigurationManager.OpenExeConfiguration(location).AppSettings.Settings["CameraFolder"];
                    if (entry != null && entry.Value.Length > 0) folder = entry.Value;
                }
                catch (ConfigurationErrorsException)
                {
                }
                return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(location), folder));
            }
        }

        public int Count
        {
            get { return filters.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            return filters.GetEnumerator();
        }
    }

    /// <summary>A camera whose frames are drawn from its image file, DesiredFrameRate times a second.</summary>
    public class VideoCaptureDevice : IVideoSource
    {
        private readonly string source;
        private Thread worker;
        private volatile bool stopping;

        public VideoCaptureDevice(string deviceMoniker)
        {
            source = deviceMoniker;
        }

        public event NewFrameEventHandler NewFrame;

        public int DesiredFrameRate { get; set; } = 10;

        public bool IsRunning
        {
            get { return worker != null && worker.IsAlive; }
        }

        public void Start()
        {
            if (IsRunning) return;
            stopping = false;
            worker = new Thread(Run) { IsBackground = true, Name = "camera" };
            worker.Start();
        }

        /// <summary>Asks the capture thread to stop; it ends after the frame it is on.</summary>
        public void SignalToStop()
        {
            stopping = true;
        }

        private void Run()
        {
            using (Image picture = Image.FromFile(source))
            {
                while (!stopping)
                {
                    using (Bitmap frame = new Bitmap(picture.Width, picture.Height))
                    {
                        using (Graphics g = Graphics.FromImage(frame))
                        {
                            g.DrawImage(picture, 0, 0, picture.Width, picture.Height);
                            g.DrawString(DateTime.Now.ToString("HH:mm:ss.f"), SystemFonts.DefaultFont, Brushes.Yellow, 4, 4);
                        }
                        NewFrameEventHandler handler = NewFrame;
                        if (handler != null) handler(this, new NewFrameEventArgs(frame));
                    }
                    Thread.Sleep(1000 / Math.Max(1, DesiredFrameRate));
                }
            }
        }
    }
}
