// Stand-in for Telerik WinControls (not served by any registry): the event raised before a text changes.
using System;

namespace Telerik.WinControls
{
    public delegate void TextChangingEventHandler(object sender, TextChangingEventArgs e);

    public class TextChangingEventArgs : EventArgs
    {
    }
}
