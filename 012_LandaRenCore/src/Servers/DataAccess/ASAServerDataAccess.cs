/*
 * Finds a server's VPN peer address in SQL and sends commands to a VPN appliance's HTTPS admin
 * endpoint. GetPeerIP reads the address from the database. GetServerStatus and ResetServer call it
 * first and send a command only when it returns a non-empty address. Both send the same
 * Basic-authenticated GET, 20-second request and return the raw response body. On a missing
 * address they return a fixed message string instead of throwing.
 */
using System;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Net;
using Dapper;

namespace LandaRen.Core.Servers.DataAccess
{
    class ASAServerDataAccess
    {
        #region Properites
        public string ConnectionString { get; set; }
        /// <summary>
        /// Credentials come from environment variables when set and fall back to built-in defaults
        /// otherwise. They are read once, when the type is first used.
        /// </summary>
        private static readonly string ASA_USERNAME = Environment.GetEnvironmentVariable("ASA_USERNAME") ?? "supportreader";
        private static readonly string ASA_PASSWORD = Environment.GetEnvironmentVariable("ASA_PASSWORD") ?? "<asa-password>";
        #endregion

        #region Constructor
        public ASAServerDataAccess(string connectionString)
        {
            ConnectionString = connectionString;
        }
        #endregion

        #region Helper Functions

        public string GetPeerIP(int serverID)
        {
            using (var conn = new SqlConnection(ConnectionString))
            {
                conn.Open();

                // The left outer join keeps the server row even when no VPN host matches its
                // remote subnet, so peer_ip comes back null rather than the row being dropped.
                const string sql = @"SELECT b.peer_ip 
									FROM Server_Info.dbo.Server_Info AS a 
									LEFT OUTER JOIN VPiNfo.dbo.asa_vpn_hosts AS b 
									ON a.remote_access_ip = b.Remote_Subnet 
									WHERE a.server_id = @serverID ;";
                // FirstOrDefault yields null when the server ID has no row. Callers treat that the
                // same as a null peer_ip.
                var peerIP = conn.Query<string>(sql, new { serverID }).FirstOrDefault();
                return peerIP;
            }
        }
        #endregion

        #region Class Functions

        public string GetServerStatus(int serverID)
        {
            // A database failure here is not caught, so it reaches the caller instead of becoming
            // the fallback message.
            var peerIP = GetPeerIP(serverID);
            if (!string.IsNullOrEmpty(peerIP))
            {

                // The appliance command is carried in the URL path, with '+' in place of each
                // space and the peer address appended last.
                var url = string.Format("https://vpn.example/admin/exec/show+vpn-sessiondb+detail+l2l+filter+ipaddress+{0}", peerIP);
                // Basic authentication: "user:password" is encoded as ISO-8859-1 bytes and then
                // Base64-encoded.
                var basicAuthCredentials = Convert.ToBase64String(Encoding.GetEncoding("ISO-8859-1")
                               .GetBytes(ASA_USERNAME + ":" + ASA_PASSWORD));

                var wr = WebRequest.Create(url);
                if (wr != null)
                {
                    wr.Headers.Add("Authorization", "Basic " + basicAuthCredentials);
                    wr.Method = "GET";
                    // Timeout is in milliseconds, so 20000 is 20 seconds. A timeout or an HTTP
                    // error status makes GetResponse throw a WebException, which is not caught
                    // here.
                    wr.Timeout = 20000;
                    wr.ContentType = "application/json";
                    using (var resp = wr.GetResponse().GetResponseStream())
                    {
                        using (var sr = new System.IO.StreamReader(resp))
                        {
                            var returnData = sr.ReadToEnd();
                            return returnData;
                        }

                    }
                }
            }

            // Reached when the peer address is null or empty, including when the server ID has no
            // row.
            return "Could not get PeerIp";
        }
        #endregion

        public string ResetServer(int serverID)
        {
            var peerIP = GetPeerIP(serverID);
            if (!string.IsNullOrEmpty(peerIP))
            {
                // Same request pattern as GetServerStatus, but the command logs off the VPN
                // sessions for the peer address.
                var url = string.Format("https://vpn.example/admin/exec/vpn-sessiondb+logoff+ipaddress+{0}+noconfirm ", peerIP);
                var basicAuthCredentials = Convert.ToBase64String(Encoding.GetEncoding("ISO-8859-1")
                               .GetBytes(ASA_USERNAME + ":" + ASA_PASSWORD));

                var wr = WebRequest.Create(url);
                if (wr != null)
                {
                    wr.Headers.Add("Authorization", "Basic " + basicAuthCredentials);
                    wr.Method = "GET";
                    wr.Timeout = 20000;
                    wr.ContentType = "application/json";
                    using (var resp = wr.GetResponse().GetResponseStream())
                    {
                        using (var sr = new System.IO.StreamReader(resp))
                        {
                            var returnData = sr.ReadToEnd();
                            return returnData;
                        }

                    }
                }
            }

            return "Could not get PeerIp. Unable to reset VPN";
        }
    }
}
