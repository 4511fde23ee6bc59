/*
 * Passes VPN-session lookups and resets for a server ID through to ASAServerDataAccess. Each call
 * builds a new data-access object from the stored connection string and returns its string
 * unchanged, so nothing is kept between calls.
 */
using System.Web;
using LandaRen.Core.Servers.DataAccess;

namespace LandaRen.Core.Servers
{
    public class ASAServer
    {
        public string ConnectionString { get; set; }

        public ASAServer(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public string GetPeerIP(int serverID)
        {
            var da = new ASAServerDataAccess(ConnectionString);
            return da.GetPeerIP(serverID);
        }

        public string GetServerStatus(int serverID)
        {
            var da = new ASAServerDataAccess(ConnectionString);
            return da.GetServerStatus(serverID);
        }

        public string ResetServer(int serverID)
        {
            var da = new ASAServerDataAccess(ConnectionString);
            return da.ResetServer(serverID);
        }
    }

}
