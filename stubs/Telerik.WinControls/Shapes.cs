// Stand-in for Telerik WinControls (not served by any registry): element shapes and fill styles.
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Telerik.WinControls
{
    public enum GradientStyles
    {
        Solid
    }

    /// <summary>An outline that an element or a control can take.</summary>
    public abstract class ElementShape : Component
    {
        protected ElementShape()
        {
        }

        protected ElementShape(IContainer container)
        {
            if (container != null)
            {
                container.Add(this);
            }
        }

        public abstract GraphicsPath CreatePath(Rectangle bounds);
    }

    /// <summary>A rectangle with rounded corners.</summary>
    public class RoundRectShape : ElementShape
    {
        public RoundRectShape()
        {
            Radius = 5;
        }

        public RoundRectShape(IContainer container)
            : base(container)
        {
            Radius = 5;
        }

        public int Radius { get; set; }

        public override GraphicsPath CreatePath(Rectangle bounds)
        {
            var path = new GraphicsPath();
            int diameter = Radius * 2;
            if (diameter <= 0 || diameter > bounds.Width || diameter > bounds.Height)
            {
                path.AddRectangle(bounds);
                return path;
            }
            path.AddArc(bounds.Left, bounds.Top, diameter, diameter, 180, 90);
            path.AddArc(bounds.Right - diameter, bounds.Top, diameter, diameter, 270, 90);
            path.AddArc(bounds.Right - diameter, bounds.Bottom - diameter, diameter, diameter, 0, 90);
            path.AddArc(bounds.Left, bounds.Bottom - diameter, diameter, diameter, 90, 90);
            path.CloseFigure();
            return path;
        }
    }
}
