/*
 * Summarises one voice transaction as a serializable property bag without logic, holding the
 * caller's name, team and total duration.
 */
using System;
using LandaRen.Core.Contact;

namespace LandaRen.Core.Transactions
{
    [Serializable]
    public class VoiceAnywhereDetails
    {
        public int TrackingNumber { get; set; }
        public NameData Name { get; set; }
        /// <summary>
        /// This date is not nullable, so if it is never set it reads as DateTime.MinValue.
        /// </summary>
        public DateTime TransactionDate { get; set; }
        public string McoID { get; set; }
        public string TeamName { get; set; }
        public TimeSpan TotalDuration { get; set; }
        public bool IsEmpty { get; set; }
    }
}
