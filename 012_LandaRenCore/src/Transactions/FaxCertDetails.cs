/*
 * Carries the delivery and entry details of one fax transaction as a serializable property bag
 * with no logic. Status and TranslatedStatus are separate strings that nothing keeps in step, so
 * callers must set both.
 */
using System;
using LandaRen.Core.Contact;

namespace LandaRen.Core.Transactions
{
    [Serializable]
    public class FaxCertDetails
    {
        public string FaxInternalStatus { get; set; }
        /// <summary>
        /// The date is nullable, so a missing date stays null instead of defaulting to
        /// DateTime.MinValue.
        /// </summary>
        public Nullable<System.DateTime> TransactionDate { get; set; }
        public string RemoteId { get; set; }
        public string OutboundOriginatingNumber { get; set; }
        public string RemoteDescription { get; set; }
        public int PagesReceived { get; set; }
        public int PagesSent { get; set; }
        public string DestinationName { get; set; }
        public string DestinationFaxNumber { get; set; }
        public Nullable<System.DateTime> DateSent { get; set; }
        public string Status { get; set; }
        public string TranslatedStatus { get; set; }
        public ApplicationEnum ApplicationType { get; set; }
        public string EnteredByUserId { get; set; }
        /// <summary>
        /// When this is set, serializing the object with a [Serializable]-based formatter also
        /// requires NameData to be serializable.
        /// </summary>
        public NameData EnteredByName { get; set; }
        public string DepartmentName { get; set; }
        public string TeamName { get; set; }
        public string ExtendedStatus { get; set; }
        public bool IsEmpty { get; set; }
    }
}
