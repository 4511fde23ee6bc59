// Stand-in for Telerik WinControls' RadForm (not served by any registry), built on a Windows Forms
// Form. It raises Initialized when its initialization ends, and runs the item of its main menu whose
// RadShortcut is pressed while the form is active.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public class RadForm : Form, ISupportInitialize
    {
        private bool initialized;

        public RadForm()
        {
            RootElement = new RootRadElement(this);
        }

        /// <summary>Raised once, at the end of InitializeComponent (EndInit), or else before Load.</summary>
        public event EventHandler Initialized;

        public RootRadElement RootElement { get; private set; }

        public string ThemeName { get; set; }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
            RaiseInitialized();
        }

        protected override void OnLoad(EventArgs e)
        {
            RaiseInitialized();
            base.OnLoad(e);
        }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            RadMenuItem item = MainMenuStrip != null ? RadMenuItem.FindShortcutItem(MainMenuStrip.Items, keyData) : null;
            if (item != null)
            {
                item.PerformClick();
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        private void RaiseInitialized()
        {
            if (!initialized)
            {
                initialized = true;
                Initialized?.Invoke(this, EventArgs.Empty);
            }
        }
    }
}
