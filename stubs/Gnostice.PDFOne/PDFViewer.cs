// Stand-in for Gnostice.PDFOne.Windows.PDFViewer (a PDF renderer control): loads a document and
// shows one page at a time, scaled by ZoomPercent. A page that draws a JPEG image shows that image;
// any other page is shown as a blank sheet. With KeyNavigationEnabled, PageDown/PageUp and the arrow
// keys turn the pages.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Gnostice.PDFOne.Windows.PDFViewer
{
    public enum ScrollBarVisibility
    {
        Never
    }

    public enum RotationAngle
    {
        CW_0
    }

    public enum StandardZoomType
    {
        ActualSize
    }

    public class ViewerPreferences
    {
        public RenderingSettings RenderingSettings { get; set; } = new RenderingSettings();
    }

    public class PDFViewer : UserControl
    {
        private readonly string licenseKey;
        private readonly Dictionary<int, Image> pageImages = new Dictionary<int, Image>();
        private PDFDocument document;
        private int currentPage;
        private double zoomPercent = 100;
        private StandardZoomType stdZoomType;

        /// <summary>The key is kept as given; the stand-in has no licence engine to check it with.</summary>
        public PDFViewer(string licenseKey)
        {
            this.licenseKey = licenseKey;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
        }

        public int BorderWidth { get; set; }
        public ScrollBarVisibility HScrollBar { get; set; }
        public ScrollBarVisibility VScrollBar { get; set; }
        public int HScrollValue { get; set; }
        public int VScrollValue { get; set; }
        public bool KeyNavigationEnabled { get; set; }
        public int PageBufferCount { get; set; } = 2;
        public RotationAngle PageRotationAngle { get; set; }
        public string Password { get; set; } = "";
        public ViewerPreferences Preferences { get; set; } = new ViewerPreferences();
        public PDFRenderOptions RenderingOptions { get; set; } = new PDFRenderOptions();

        public PDFDocument Document
        {
            get { return document; }
            set
            {
                ClearPages();
                document = value;
                currentPage = 0;
                Invalidate();
            }
        }

        public bool PDFLoaded
        {
            get { return document != null; }
        }

        public StandardZoomType StdZoomType
        {
            get { return stdZoomType; }
            set
            {
                stdZoomType = value;
                if (value == StandardZoomType.ActualSize) ZoomPercent = 100;
            }
        }

        public double ZoomPercent
        {
            get { return zoomPercent; }
            set
            {
                zoomPercent = Math.Max(10, Math.Min(800, value));
                Invalidate();
            }
        }

        public void LoadDocument(string fileName)
        {
            Document = new PDFDocument(fileName);
        }

        public void CloseDocument()
        {
            Document = null;
        }

        public void ZoomIn()
        {
            ZoomPercent = zoomPercent * 1.25;
        }

        public void ZoomOut()
        {
            ZoomPercent = zoomPercent / 1.25;
        }

        private void ShowPage(int index)
        {
            if (document == null) return;
            currentPage = Math.Max(0, Math.Min(document.PageCount - 1, index));
            Invalidate();
        }

        protected override bool IsInputKey(Keys keyData)
        {
            return KeyNavigationEnabled && (keyData == Keys.Up || keyData == Keys.Down) || base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (KeyNavigationEnabled)
            {
                if (e.KeyCode == Keys.PageDown || e.KeyCode == Keys.Down) ShowPage(currentPage + 1);
                else if (e.KeyCode == Keys.PageUp || e.KeyCode == Keys.Up) ShowPage(currentPage - 1);
                else if (e.KeyCode == Keys.Home) ShowPage(0);
                else if (e.KeyCode == Keys.End && document != null) ShowPage(document.PageCount - 1);
            }
            base.OnKeyDown(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            Focus();
            base.OnMouseDown(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(BackColor);
            if (document != null)
            {
                PDFDocument.Page page = document.GetPage(currentPage);
                // Page sizes are in points; actual size is 96 pixels to the inch.
                float scale = (float)(zoomPercent / 100.0 * 96.0 / 72.0);
                float width = page.Size.Width * scale, height = page.Size.Height * scale;
                float left = Math.Max(BorderWidth, (ClientSize.Width - width) / 2) - HScrollValue;
                float top = BorderWidth - VScrollValue;
                RectangleF sheet = new RectangleF(left, top, width, height);

                e.Graphics.FillRectangle(Brushes.White, sheet);
                Image image = PageImage(currentPage, page);
                if (image != null) e.Graphics.DrawImage(image, sheet);
                e.Graphics.DrawRectangle(Pens.Gray, left, top, width, height);
            }
            base.OnPaint(e);
        }

        /// <summary>The page's decoded image; at most PageBufferCount pages are kept decoded.</summary>
        private Image PageImage(int index, PDFDocument.Page page)
        {
            Image image;
            if (pageImages.TryGetValue(index, out image)) return image;
            if (page.Jpeg == null) return null;
            try
            {
                image = Image.FromStream(new MemoryStream(page.Jpeg));
            }
            catch (ArgumentException)
            {
                return null;
            }
            if (pageImages.Count >= Math.Max(1, PageBufferCount)) ClearPages();
            pageImages[index] = image;
            return image;
        }

        private void ClearPages()
        {
            foreach (Image image in pageImages.Values) image.Dispose();
            pageImages.Clear();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) ClearPages();
            base.Dispose(disposing);
        }
    }
}
