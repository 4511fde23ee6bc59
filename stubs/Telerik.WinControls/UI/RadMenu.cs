// Stand-in for Telerik WinControls' menus (not served by any registry): RadMenu is a Windows Forms
// MenuStrip, RadDropDownMenu a ContextMenuStrip, RadMenuItem a ToolStripMenuItem (Items are its
// drop-down items, IsChecked its check mark, Shortcuts its RadShortcuts) and RadMenuSeparatorItem a
// ToolStripSeparator. Items take ToolStripItems: Items.Add(item) or Items.AddRange(new ToolStripItem[] { … }).
using System.ComponentModel;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public class RadMenu : MenuStrip, ISupportInitialize
    {
        public RadMenu()
        {
            RootElement = new RadMenuRootElement(this);
        }

        public RadMenuRootElement RootElement { get; private set; }

        public string ThemeName { get; set; }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }

        /// <summary>The top element of a RadMenu; it carries the menu bar's look.</summary>
        public class RadMenuRootElement : RootRadElement
        {
            public RadMenuRootElement(RadMenu menu)
                : base(menu)
            {
            }
        }
    }

    public class RadDropDownMenu : ContextMenuStrip, ISupportInitialize
    {
        public RadDropDownMenu()
        {
        }

        public RadDropDownMenu(IContainer container)
            : base(container)
        {
        }

        public string ThemeName { get; set; }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public class RadMenuItem : ToolStripMenuItem
    {
        public RadMenuItem()
        {
            Shortcuts = new RadShortcutCollection(this);
        }

        public bool IsChecked
        {
            get { return Checked; }
            set { Checked = value; }
        }

        public ToolStripItemCollection Items
        {
            get { return DropDownItems; }
        }

        public RadShortcutCollection Shortcuts { get; private set; }

        /// <summary>The enabled item among these items and their drop-downs one of whose shortcuts is the key.</summary>
        internal static RadMenuItem FindShortcutItem(ToolStripItemCollection items, Keys keyData)
        {
            foreach (ToolStripItem entry in items)
            {
                var item = entry as RadMenuItem;
                if (item == null)
                {
                    continue;
                }
                if (item.Enabled && item.Shortcuts.IsMatch(keyData))
                {
                    return item;
                }
                RadMenuItem found = FindShortcutItem(item.Items, keyData);
                if (found != null)
                {
                    return found;
                }
            }
            return null;
        }
    }

    public class RadMenuSeparatorItem : ToolStripSeparator
    {
    }
}
