// Stand-in for Telerik WinControls (not served by any registry): the element tree of a control.
// Here an element either carries the look of a real Windows Forms control (its host), so that setting
// its text, colours, font or padding changes that control, or holds its values for whoever reads them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    public class RadElement
    {
        private readonly List<RadElement> children = new List<RadElement>();
        private string text = string.Empty;
        private Color backColor = Color.Empty;
        private Color foreColor = Color.Empty;
        private Font font;
        private Padding padding;
        private Padding margin;

        public RadElement()
        {
        }

        /// <summary>An element whose text, colours, font, padding and margin are those of the host control.</summary>
        protected RadElement(Control host)
        {
            Host = host;
        }

        protected Control Host { get; private set; }

        public string Name { get; set; }

        public virtual string Text
        {
            get { return Host != null ? Host.Text : text; }
            set
            {
                text = value;
                if (Host != null)
                {
                    Host.Text = value;
                }
            }
        }

        public virtual Color BackColor
        {
            get { return Host != null ? Host.BackColor : backColor; }
            set
            {
                backColor = value;
                if (Host != null)
                {
                    Host.BackColor = value;
                }
            }
        }

        public virtual Color ForeColor
        {
            get { return Host != null ? Host.ForeColor : foreColor; }
            set
            {
                foreColor = value;
                if (Host != null)
                {
                    Host.ForeColor = value;
                }
            }
        }

        public virtual Font Font
        {
            get { return Host != null ? Host.Font : font; }
            set
            {
                font = value;
                if (Host != null)
                {
                    Host.Font = value;
                }
            }
        }

        public Padding Padding
        {
            get { return Host != null ? Host.Padding : padding; }
            set
            {
                padding = value;
                if (Host != null)
                {
                    Host.Padding = value;
                }
            }
        }

        public Padding Margin
        {
            get { return Host != null ? Host.Margin : margin; }
            set
            {
                margin = value;
                if (Host != null)
                {
                    Host.Margin = value;
                }
            }
        }

        /// <summary>Outline of the element; null keeps it rectangular.</summary>
        public virtual ElementShape Shape { get; set; }

        public RadElement GetChildAt(int index)
        {
            return children[index];
        }

        internal void AddChild(RadElement child)
        {
            children.Add(child);
        }
    }

    /// <summary>The top element of a control; it carries the control's own look.</summary>
    public class RootRadElement : RadElement
    {
        private bool applyShapeToControl;

        public RootRadElement(Control host)
            : base(host)
        {
            host.SizeChanged += (sender, e) => ApplyShape();
        }

        /// <summary>When true, the control's region follows the root element's Shape.</summary>
        public bool ApplyShapeToControl
        {
            get { return applyShapeToControl; }
            set
            {
                applyShapeToControl = value;
                ApplyShape();
            }
        }

        public override ElementShape Shape
        {
            get { return base.Shape; }
            set
            {
                base.Shape = value;
                ApplyShape();
            }
        }

        private void ApplyShape()
        {
            if (applyShapeToControl && Shape != null && Host.Width > 0 && Host.Height > 0)
            {
                using (var path = Shape.CreatePath(new Rectangle(Point.Empty, Host.Size)))
                {
                    Host.Region = new Region(path);
                }
            }
        }
    }
}
