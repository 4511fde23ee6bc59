/*
 * Describes one automatically recorded call with a start time, an optional end time, the recording
 * length and caller fields. It is not marked [Serializable].
 */
using System;

namespace LandaRen.Core.Transactions
{
    public class VoiceAutoRecordDetails
    {
        public bool IsEmpty { get; set; }
        public DateTime CallStart { get; set; }
        /// <summary>
        /// Unlike CallStart, this is nullable, so it can stay unset.
        /// </summary>
        public DateTime? CallEnd { get; set; }
        public TimeSpan RecordingLength { get; set; }
        public string Ani { get; set; }
        public string CallState { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string Team { get; set; }
    }
}
