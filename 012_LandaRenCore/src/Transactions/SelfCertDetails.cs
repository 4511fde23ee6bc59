/*
 * Holds a completion flag and status text, and nothing ties IsComplete to Status.
 */
using System;

namespace LandaRen.Core.Transactions
{
    [Serializable]
    public class SelfCertDetails
    {
        public bool IsComplete { get; set; }
        public string Status { get; set; }
        public bool IsEmpty { get; set; }
    }
}
