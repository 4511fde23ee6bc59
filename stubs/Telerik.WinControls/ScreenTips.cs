// Stand-in for Telerik WinControls (not served by any registry): the event by which a control asks
// for the screen tip (a rich tooltip) of one of its elements.
using System;

namespace Telerik.WinControls
{
    public delegate void ScreenTipNeededEventHandler(object sender, ScreenTipNeededEventArgs e);

    public class ScreenTipNeededEventArgs : EventArgs
    {
        public ScreenTipNeededEventArgs(RadElement item)
        {
            Item = item;
        }

        /// <summary>The element under the mouse, for example a grid cell.</summary>
        public RadElement Item { get; private set; }
    }
}
