/*
 * Groups the fields that describe one document transaction as settable properties with no
 * behaviour. Unlike most of the types here, it is not marked [Serializable].
 */
using System;

namespace LandaRen.Core.Transactions
{
    public class DocumentDetails
    {
        public string DemRHA_ID { get; set; }
        public string Description { get; set; }
        public string FullName { get; set; }
        public string SubTranType { get; set; }
        public int TrackingNumber { get; set; }
        public DateTime TranDate { get; set; }
        public string TranTeam { get; set; }
        public string TypeDescription { get; set; }
    }
}
