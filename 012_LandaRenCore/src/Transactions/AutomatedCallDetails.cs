/*
 * Carries one automated call record as a serializable set of settable properties with no logic.
 * Nothing validates or links the values, so callers fill them in and read them directly.
 */
using System;
using LandaRen.Core.Contact;

namespace LandaRen.Core.Transactions
{
    [Serializable]
    public class AutomatedCallDetails
    {
        public int TrackingNumber { get; set; }
        public NameData DemographicsName { get; set; }
        public NameData ClinicalName { get; set; }
        public string SpeedDial { get; set; }
        public string McoName { get; set; }
        public string UserAccount { get; set; }
        /// <summary>
        /// Each date is nullable, so a date that was never set reads as null rather than
        /// DateTime.MinValue.
        /// </summary>
        public Nullable<System.DateTime> StartDate { get; set; }
        public Nullable<System.DateTime> DemographicDate { get; set; }
        public Nullable<System.DateTime> ClinicalDate { get; set; }
        public Nullable<System.DateTime> FirstOutDate { get; set; }
        public Nullable<System.DateTime> LastOutDate { get; set; }
        public Nullable<System.DateTime> ResponseDate { get; set; }
        public Nullable<System.DateTime> ReplyDate { get; set; }
        public Nullable<System.DateTime> FirstBackDate { get; set; }
        /// <summary>
        /// This flag is stored, not computed from the other properties.
        /// </summary>
        public bool IsEmpty { get; set; }
    }
}
