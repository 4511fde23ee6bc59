namespace LandaRen.Core.Transcriptions
{
    /// <summary>
    /// Used to transfer requests for transcription to the transcribe worker and then to mturk, and track financial data all along the way (e,g, make-up fee).
    /// </summary>
    public class Transcription
    {
        /// <summary>
        /// Plain data holder with no validation; any value, including null strings, is accepted.
        /// </summary>
        public  int TrackingNumber { get; set; }

        public  int ServerID { get; set; }

        public  string UserID { get; set; }

        public  string PhoneNumber { get; set; }

        public  string RequestType { get; set; }

        /// <summary>
        /// An int, so any fractional currency has to be stored in whole units.
        /// </summary>
        public  int Amount { get; set; }

        public  string Notes { get; set; }
    }
}
