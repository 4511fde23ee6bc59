// Stand-in for Gnostice.PDFOne's rendering settings and enumerations, which the capture dialog's
// designer sets on its PDF viewer; the stand-in viewer keeps them as given.
using System;

namespace Gnostice.PDFOne
{
    [Flags]
    public enum AnnotTypeFlags
    {
        kPopupAnnots = 0x1,
        kAll = 0xFFFF
    }

    [Flags]
    public enum ItemsRenderingRule
    {
    }

    [Flags]
    public enum ItemsToRender
    {
    }

    public enum ColorMode
    {
        Colored
    }

    public class ImageSettings
    {
        public ColorMode ColorMode { get; set; }
    }

    public class RenderingSettings
    {
        public ItemsRenderingRule AnnotsRenderingRule { get; set; }
        public ItemsRenderingRule FormfieldsRenderingRule { get; set; }
        public ImageSettings Image { get; set; } = new ImageSettings();
        public ItemsToRender ItemsToRender { get; set; }
    }

    public class PDFRenderOptions
    {
        public bool SmoothImages { get; set; }
        public bool SmoothLineart { get; set; }
        public bool SmoothText { get; set; }
    }
}
