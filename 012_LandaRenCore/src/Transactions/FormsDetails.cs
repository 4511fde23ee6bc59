/*
 * Describes one captured form, with its creator, creation time and page count, as a serializable
 * property bag. IsEmpty is set by callers and is not computed.
 */
using System;
using LandaRen.Core.Contact;

namespace LandaRen.Core.Transactions
{
    [Serializable]
    public class FormsDetails
    {
        public Nullable<System.DateTime> CreateDate { get; set; }
        public int PageCount { get; set; }
        public NameData EnteredBy { get; set; }
        public string DemographicUserID { get; set; }
        public string FormName { get; set; }
        public string Description { get; set; }
        public bool IsEmpty { get; set; }
    }
}
