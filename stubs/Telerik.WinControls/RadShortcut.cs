// Stand-in for Telerik WinControls (not served by any registry): keyboard shortcuts of menu items.
// A RadForm runs the Click of the enabled item of its main menu whose shortcut is pressed (see
// RadForm.ProcessCmdKey).
using System.Collections.ObjectModel;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    public class RadShortcut
    {
        public RadShortcut(Keys modifiers, params Keys[] keyMappings)
        {
            Modifiers = modifiers;
            KeyMappings = keyMappings;
        }

        public Keys Modifiers { get; private set; }

        public Keys[] KeyMappings { get; private set; }

        /// <summary>True when the key with its modifiers is this shortcut.</summary>
        public bool IsMatch(Keys keyData)
        {
            return KeyMappings.Length == 1 && keyData == (Modifiers | KeyMappings[0]);
        }

        /// <summary>For example "Ctrl+R".</summary>
        public override string ToString()
        {
            string text = string.Empty;
            if ((Modifiers & Keys.Control) == Keys.Control)
            {
                text += "Ctrl+";
            }
            if ((Modifiers & Keys.Alt) == Keys.Alt)
            {
                text += "Alt+";
            }
            if ((Modifiers & Keys.Shift) == Keys.Shift)
            {
                text += "Shift+";
            }
            foreach (Keys key in KeyMappings)
            {
                text += key >= Keys.D0 && key <= Keys.D9 ? ((int)(key - Keys.D0)).ToString() : key.ToString();
            }
            return text;
        }
    }

    /// <summary>The shortcuts of one menu item; the first one is shown beside the item's text.</summary>
    public class RadShortcutCollection : Collection<RadShortcut>
    {
        private readonly ToolStripMenuItem owner;

        internal RadShortcutCollection(ToolStripMenuItem owner)
        {
            this.owner = owner;
        }

        protected override void InsertItem(int index, RadShortcut item)
        {
            base.InsertItem(index, item);
            owner.ShortcutKeyDisplayString = this[0].ToString();
        }

        /// <summary>True when one of the shortcuts is the key with its modifiers.</summary>
        public bool IsMatch(Keys keyData)
        {
            foreach (RadShortcut shortcut in this)
            {
                if (shortcut.IsMatch(keyData))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
