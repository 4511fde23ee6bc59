/*
 * Lists and sets a user's active signature on a given server. Each call creates a
 * SignaturesDataAccess from that server's VoicertDb value, so nothing is kept between calls.
 */
using System.Data;
using LandaRen.Core.Servers;
using LandaRen.Core.Utilities.DataAccess;

namespace LandaRen.Core.Utilities
{
    public class Signatures
    {
        public Signatures()
        {
        }

        public DataSet GetSignaturesForUser(string userID, Server server)
        {
            SignaturesDataAccess dataAccess = new SignaturesDataAccess(server.VoicertDb);
            return dataAccess.GetSignaturesForUser(userID);
        }

        public void SetActiveSignature(int keyID, string userID, Server server)
        {
            SignaturesDataAccess dataAccess = new SignaturesDataAccess(server.VoicertDb);
            dataAccess.SetActiveSignature(keyID, userID);
        }
    }
}
