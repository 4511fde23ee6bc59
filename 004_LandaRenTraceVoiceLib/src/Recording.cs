/*
 * Holds a recording's patient, admission, insurance and indexing details plus a server file path
 * as settable properties, with no logic or validation.
 */
using System;

namespace LandaRen.TraceVoice.Lib
{
    public class Recording
    {
        public string AccountNumber { get; set; }
        public DateTime AdmitDate { get; set; }
        public DateTime DateCreated { get; set; }
        public DateTime DateOfBirth { get; set; }
        public string FirstName { get; set; }
        public string IndexedBy { get; set; }
        public string InsuranceCompanyName { get; set; }
        public string LastName { get; set; }
        public string MRNNumber { get; set; }
        public string PolicyNumber { get; set; }
        public string RecordedFileServerPath { get; set; }
        /// <summary>
        /// An int here, whereas UserManager's file-name methods take the tracking number as a
        /// string.
        /// </summary>
        public int TrackingNumber { get; set; }

    }
}
