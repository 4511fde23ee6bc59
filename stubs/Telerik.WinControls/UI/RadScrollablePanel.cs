// Stand-in for Telerik WinControls' RadScrollablePanel (not served by any registry): a Windows Forms
// Panel holding a scrolling container (PanelContainer) that fills it; child controls go into the container.
using System.ComponentModel;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public class RadScrollablePanel : Panel, ISupportInitialize
    {
        public RadScrollablePanel()
        {
            RootElement = new RootRadElement(this);
            PanelContainer = new ScrollablePanelContainer { Dock = DockStyle.Fill };
            Controls.Add(PanelContainer);
        }

        public RootRadElement RootElement { get; private set; }

        public ScrollablePanelContainer PanelContainer { get; private set; }

        public string ThemeName { get; set; }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>The inner, scrolling part of a RadScrollablePanel.</summary>
    public class ScrollablePanelContainer : Panel
    {
        public ScrollablePanelContainer()
        {
            AutoScroll = true;
        }
    }
}
