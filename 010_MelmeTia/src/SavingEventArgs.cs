/*
 * Event data naming the tracking number and the control involved in a save.
 */
using System;

namespace MelmeTia
{
    public class SavingEventArgs : EventArgs
    {
        public string ControlName;
        public string TrackingNumber;


        public SavingEventArgs(string trackingNumber, string controlName)
        {
            TrackingNumber      = trackingNumber;
            ControlName         = controlName;
        }
    }
}
