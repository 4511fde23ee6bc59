// Stand-in for AForge.Controls.VideoSourcePlayer: a control that shows the frames of its video
// source, scaled into its area, and hands out a copy of the frame on show.
using System;
using System.Drawing;
using System.Windows.Forms;
using AForge.Video;

namespace AForge.Controls
{
    public class VideoSourcePlayer : Control
    {
        private readonly object frameLock = new object();
        private IVideoSource videoSource;
        private Bitmap currentFrame;

        public VideoSourcePlayer()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        public IVideoSource VideoSource
        {
            get { return videoSource; }
            set
            {
                if (videoSource != null) videoSource.NewFrame -= OnNewFrame;
                videoSource = value;
                lock (frameLock)
                {
                    if (currentFrame != null) currentFrame.Dispose();
                    currentFrame = null;
                }
                if (videoSource != null) videoSource.NewFrame += OnNewFrame;
                Invalidate();
            }
        }

        public void Start()
        {
            if (videoSource != null) videoSource.Start();
        }

        /// <summary>A copy of the frame on show, or null before the first frame.</summary>
        public Bitmap GetCurrentVideoFrame()
        {
            lock (frameLock)
            {
                return currentFrame == null ? null : (Bitmap)currentFrame.Clone();
            }
        }

        private void OnNewFrame(object sender, NewFrameEventArgs eventArgs)
        {
            lock (frameLock)
            {
                if (currentFrame != null) currentFrame.Dispose();
                currentFrame = (Bitmap)eventArgs.Frame.Clone();
            }
            if (IsHandleCreated && !IsDisposed)
            {
                try { BeginInvoke(new MethodInvoker(Invalidate)); } catch (InvalidOperationException) { }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(BackColor);
            lock (frameLock)
            {
                if (currentFrame != null) e.Graphics.DrawImage(currentFrame, ClientRectangle);
            }
            base.OnPaint(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && videoSource != null) videoSource.NewFrame -= OnNewFrame;
            base.Dispose(disposing);
        }
    }
}
