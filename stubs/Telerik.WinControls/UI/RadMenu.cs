// Stand-in for Telerik WinControls' menus (not served by any registry): RadMenu is a Windows Forms
// MenuStrip, RadDropDownMenu a ContextMenuStrip, RadMenuItem a ToolStripMenuItem (Items are its
// drop-down items, IsChecked its check mark, Shortcuts its RadShortcuts) and RadMenuSeparatorItem a
// ToolStripSeparator. Items take ToolStripItems: Items.Add(item) or Items.AddRange(new ToolStripItem[] { … }).
using System;
using System.Collections.Generic;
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
        private static readonly List<WeakReference> itemsWithShortcuts = new List<WeakReference>();

        public RadMenuItem()
        {
            Shortcuts = new ShortcutList(this);
        }

        public RadMenuItem(string text)
            : this()
        {
            Text = text;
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

        /// <summary>The enabled item of the form (or of no form) one of whose shortcuts is the key.</summary>
        internal static RadMenuItem FindShortcutItem(Form form, Keys keyData)
        {
            lock (itemsWithShortcuts)
            {
                itemsWithShortcuts.RemoveAll(reference => !reference.IsAlive);
                foreach (WeakReference reference in itemsWithShortcuts)
                {
                    var item = (RadMenuItem)reference.Target;
                    if (item != null && !item.IsDisposed && !item.IsOnDisposedStrip() && item.Enabled && item.Shortcuts.IsMatch(keyData))
                    {
                        Form owner = item.FindForm();
                        if (owner == null || owner == form)
                        {
                            return item;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>True once the item is on no menu, or its menu is gone with its form.</summary>
        private bool IsOnDisposedStrip()
        {
            ToolStripItem top = this;
            while (top.OwnerItem != null)
            {
                top = top.OwnerItem;
            }
            return top.Owner == null || top.Owner.IsDisposed;
        }

        private Form FindForm()
        {
            ToolStripItem top = this;
            while (top.OwnerItem != null)
            {
                top = top.OwnerItem;
            }
            ToolStrip strip = top.Owner;
            var contextMenu = strip as ContextMenuStrip;
            if (contextMenu != null)
            {
                return contextMenu.SourceControl != null ? contextMenu.SourceControl.FindForm() : null;
            }
            return strip != null ? strip.FindForm() : null;
        }

        private sealed class ShortcutList : RadShortcutCollection
        {
            private readonly RadMenuItem owner;

            public ShortcutList(RadMenuItem owner)
                : base(owner)
            {
                this.owner = owner;
            }

            protected override void InsertItem(int index, RadShortcut item)
            {
                base.InsertItem(index, item);
                lock (itemsWithShortcuts)
                {
                    if (!itemsWithShortcuts.Exists(reference => reference.Target == owner))
                    {
                        itemsWithShortcuts.Add(new WeakReference(owner));
                    }
                }
            }
        }
    }

    public class RadMenuSeparatorItem : ToolStripSeparator
    {
    }
}
