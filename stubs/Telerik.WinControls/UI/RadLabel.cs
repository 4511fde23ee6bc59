// Stand-in for Telerik WinControls' RadLabel (not served by any registry), built on a Windows Forms
// Label; it sizes itself to its text unless AutoSize is turned off.
using System.ComponentModel;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public class RadLabel : Label, ISupportInitialize
    {
        public RadLabel()
        {
            AutoSize = true;
            RootElement = new RootRadElement(this);
        }

        public RootRadElement RootElement { get; private set; }

        public string ThemeName { get; set; }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }
}
