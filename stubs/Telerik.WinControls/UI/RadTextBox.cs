// Stand-in for Telerik WinControls' RadTextBox (not served by any registry), built on a Windows Forms
// TextBox. TextChanging comes with every change of the text, typed or set, before TextChanged;
// NullText is shown in grey while the box is empty and has no focus.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public class RadTextBox : TextBox, ISupportInitialize
    {
        private const int WM_PAINT = 0x000F;
        private string nullText = string.Empty;

        public RadTextBox()
        {
            RootElement = new RootRadElement(this);
        }

        public event TextChangingEventHandler TextChanging;

        public RootRadElement RootElement { get; private set; }

        public string ThemeName { get; set; }

        /// <summary>Hint shown while the box is empty.</summary>
        public string NullText
        {
            get { return nullText; }
            set
            {
                nullText = value ?? string.Empty;
                Invalidate();
            }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }

        protected override void OnTextChanged(EventArgs e)
        {
            TextChanging?.Invoke(this, new TextChangingEventArgs());
            base.OnTextChanged(e);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            Invalidate();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            Invalidate();
        }

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            if (m.Msg == WM_PAINT && TextLength == 0 && !Focused && nullText.Length > 0)
            {
                using (Graphics graphics = CreateGraphics())
                {
                    TextRenderer.DrawText(graphics, nullText, Font, ClientRectangle, SystemColors.GrayText, BackColor, TextFormatFlags.Left | TextFormatFlags.Top);
                }
            }
        }
    }
}
