/*
 * A tab control that swallows window message 0x1328 at run time, replying 1 instead of letting the
 * base control handle it.
 */
using System;
using System.Security.Permissions;
using System.Windows.Forms;

namespace MelmeTia
{
    public class CustomTabControl : TabControl
    {
        [SecurityPermissionAttribute(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // The design-mode check lets the designer still get default handling for this message.
            if (m.Msg == 0x1328 && !this.DesignMode)
            {
                m.Result = (IntPtr)1;
                return;
            }
            base.WndProc(ref m);
        }
    }
}
