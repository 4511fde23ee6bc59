using System;
using System.Drawing;
using System.Windows.Forms;

namespace MelmeTia
{
    /// <summary>
    /// A combo box drawn with a one-pixel border of BorderColor (grey at rest, yellow while it has the focus).
    /// </summary>
    public class ComboBoxWithBorder : ComboBox
    {
        private const int WM_PAINT = 0xF;

        private Color borderColor = Color.Gray;

        public Color BorderColor
        {
            get { return borderColor; }
            set
            {
                borderColor = value;
                Invalidate();
            }
        }

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            if (m.Msg == WM_PAINT)
            {
                DrawBorder();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            DrawBorder();
        }

        private void DrawBorder()
        {
            try
            {
                using (Graphics graphics = CreateGraphics())
                using (Pen pen = new Pen(borderColor))
                {
                    graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
                }
            }
            catch (Exception)
            {
                // No window to draw on yet
            }
        }
    }
}
