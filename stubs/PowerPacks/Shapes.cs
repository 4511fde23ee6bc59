// Stand-in for Microsoft.VisualBasic.PowerPacks' ShapeContainer, Shape and LineShape: a see-through
// container control that draws the lines put in its Shapes collection.
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.VisualBasic.PowerPacks
{
    public abstract class Shape
    {
        internal ShapeContainer Container;

        public string Name { get; set; }

        internal abstract void Draw(Graphics graphics);

        protected void Redraw()
        {
            if (Container != null) Container.Invalidate();
        }
    }

    public class LineShape : Shape
    {
        private Color borderColor = SystemColors.WindowText;
        private int borderWidth = 1;
        private int x1, y1, x2, y2;

        public Color BorderColor { get { return borderColor; } set { borderColor = value; Redraw(); } }
        public int BorderWidth { get { return borderWidth; } set { borderWidth = value; Redraw(); } }
        public int X1 { get { return x1; } set { x1 = value; Redraw(); } }
        public int Y1 { get { return y1; } set { y1 = value; Redraw(); } }
        public int X2 { get { return x2; } set { x2 = value; Redraw(); } }
        public int Y2 { get { return y2; } set { y2 = value; Redraw(); } }

        internal override void Draw(Graphics graphics)
        {
            using (Pen pen = new Pen(borderColor, borderWidth))
                graphics.DrawLine(pen, x1, y1, x2, y2);
        }
    }

    public class ShapeCollection : IEnumerable
    {
        private readonly List<Shape> shapes = new List<Shape>();
        private readonly ShapeContainer owner;

        internal ShapeCollection(ShapeContainer owner)
        {
            this.owner = owner;
        }

        public void Add(Shape shape)
        {
            shape.Container = owner;
            shapes.Add(shape);
            owner.Invalidate();
        }

        public void AddRange(Shape[] shapes)
        {
            foreach (Shape shape in shapes) Add(shape);
        }

        public IEnumerator GetEnumerator()
        {
            return shapes.GetEnumerator();
        }
    }

    public class ShapeContainer : Control
    {
        public ShapeContainer()
        {
            Shapes = new ShapeCollection(this);
            SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.Transparent;
        }

        public ShapeCollection Shapes { get; private set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            foreach (Shape shape in Shapes) shape.Draw(e.Graphics);
            base.OnPaint(e);
        }
    }
}
