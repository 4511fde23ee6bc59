/*
 * Event data that carries the patient search item a user picked to whoever handles the event.
 */
using System;
using LandaRen.TraceVoice.Lib.ServiceObjects;

namespace MelmeTia
{
    public class SelectedPatientEventArgs : EventArgs
    {
        #region Public Fields

        /// <summary>
        /// Stores the same instance passed to the constructor, so handlers share the object with
        /// the sender.
        /// </summary>
        public PatientSearchItem SelectedPatientSearchItem;

        #endregion Public Fields

        #region Public Constructors

        public SelectedPatientEventArgs(PatientSearchItem selectedItem)
        {
            this.SelectedPatientSearchItem = selectedItem;
        }

        #endregion Public Constructors
    }
}
