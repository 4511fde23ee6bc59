// Stand-in for Telerik WinControls' RadTextBox (not served by any registry), built on a Windows Forms
// TextBox. TextChanging comes before every change of the text, typed or set, and can cancel it;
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
        private string acceptedText = string.Empty;
        private bool reverting;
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
            if (reverting)
            {
                return;
            }
            string newText = Text;
            if (newText != acceptedText)
            {
                var args = new TextChangingEventArgs(acceptedText, newText);
                TextChanging?.Invoke(this, args);
                if (args.Cancel)
                {
                    reverting = true;
                    Text = acceptedText;
                    SelectionStart = acceptedText.Length;
                    reverting = false;
                    return;
                }
                acceptedText = newText;
            }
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
