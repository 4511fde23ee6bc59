// Part of the stand-in for the MultiMedia Soft audio controls (no registry serves them): events are
// raised after the call that caused them has returned, on the thread of the form, as a device would.
using System;
using System.Threading;
using System.Windows.Forms;

namespace MultiMediaSoft.Audio
{
    internal static class EventPost
    {
        /// <summary>Runs the action later on the control's thread; at once where there is no message loop to post to.</summary>
        public static void Post(Control owner, SynchronizationContext context, Action action)
        {
            if (owner.IsHandleCreated && !owner.IsDisposed)
            {
                owner.BeginInvoke(action);
            }
            else if (context != null)
            {
                context.Post(state => action(), null);
            }
            else
            {
                action();
            }
        }
    }
}
