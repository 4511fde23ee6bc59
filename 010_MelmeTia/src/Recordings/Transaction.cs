using LandaRen.Core.Servers;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.Utilities;

namespace MelmeTia.Recordings
{
    /// <summary>
    /// A new recording's transaction on the user's server.
    /// </summary>
    public class Transaction
    {
        private readonly User user;
        private readonly Server server;

        public Transaction(User user, Server server)
        {
            this.user = user;
            this.server = server;
        }

        /// <summary>
        /// Asks the TraceService for the next tracking number of the server (it travels encrypted).
        /// </summary>
        public string GetNewTrackingNumber()
        {
            string encryptedTrackingNumber = Utility.GetWebServiceInstance().GetNewTrackingNumber(Encryption.EncryptString(user.UserID), server.ServerID);
            string trackingNumber = Encryption.DecryptString(encryptedTrackingNumber);
            Utility.AddToDiagnosticsLog("Inside Transaction.GetNewTrackingNumber tracking number:" + trackingNumber);
            return trackingNumber;
        }
    }
}
