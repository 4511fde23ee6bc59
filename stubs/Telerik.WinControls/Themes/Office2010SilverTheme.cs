// Stand-in for Telerik WinControls' Office 2010 Silver theme component (not served by any registry).
// Placing it on a form makes the theme name known; the stand-in controls keep the Windows Forms look.
using System.ComponentModel;

namespace Telerik.WinControls.Themes
{
    public class Office2010SilverTheme : Component
    {
        public Office2010SilverTheme()
        {
        }

        public Office2010SilverTheme(IContainer container)
        {
            if (container != null)
            {
                container.Add(this);
            }
        }

        public string ThemeName
        {
            get { return "Office2010Silver"; }
        }
    }
}
