/*
 * Holds one on-demand voice transaction with no logic: call information and type, call and
 * recording durations, who entered it, and the team.
 */
using System;
using LandaRen.Core.Contact;

namespace LandaRen.Core.Transactions
{
    [Serializable]
    public class VoiceOnDemandDetails
    {
        public string CallInformation { get; set; }
        public string CallType { get; set; }
        /// <summary>
        /// These are two separate TimeSpans, and nothing relates CallDuration to RecordingLength.
        /// </summary>
        public TimeSpan CallDuration { get; set; }
        public TimeSpan RecordingLength { get; set; }
        public NameData EnteredBy { get; set; }
        public string TeamName { get; set; }
        public DateTime TransactionDate { get; set; }
        public bool IsEmpty { get; set; }
    }
}
