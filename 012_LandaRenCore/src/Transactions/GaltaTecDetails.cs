/*
 * Records when and from where a capture came, its page count and who entered it. Every property is
 * a plain value that can be set.
 */
using System;
using LandaRen.Core.Contact;

namespace LandaRen.Core.Transactions
{
    [Serializable]
    public class GaltaTecDetails
    {
        public Nullable<System.DateTime> CaptureDate { get; set; }
        public int PageCount { get; set; }
        public string CaptureOrigin { get; set; }
        public NameData EnteredBy { get; set; }
        public string DemographicUserID { get; set; }
        public bool IsEmpty { get; set; }
    }
}
