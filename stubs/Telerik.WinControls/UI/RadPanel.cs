// Stand-in for Telerik WinControls' RadPanel (not served by any registry), built on a Windows Forms
// Panel. GetChildAt(0) is the panel element, whose child 0 is its fill; both carry the panel's look.
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.UI
{
    public class RadPanel : Panel, ISupportInitialize
    {
        public RadPanel()
        {
            RootElement = new RootRadElement(this);
            PanelElement = new RadPanelElement(this);
            RootElement.AddChild(PanelElement);
        }

        public RootRadElement RootElement { get; private set; }

        public RadPanelElement PanelElement { get; private set; }

        public string ThemeName { get; set; }

        public RadElement GetChildAt(int index)
        {
            return RootElement.GetChildAt(index);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public class RadPanelElement : RadElement
    {
        public RadPanelElement(Control host)
            : base(host)
        {
            PanelFill = new FillPrimitive(host);
            AddChild(PanelFill);
        }

        public FillPrimitive PanelFill { get; private set; }
    }
}
