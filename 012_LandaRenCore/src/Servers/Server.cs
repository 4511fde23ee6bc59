/*
 * Describes one managed server and hands out connection strings for its databases. Construction
 * reads the server's row through ServerDataAccess using an initial connection string. It then
 * composes a SQL data source from the database address, port and instance, fetches read-write
 * credentials, and stores a base connection string. The database properties then retarget that
 * string to a catalog. Construction throws when no connection string can be built. The static
 * helpers look up credentials and list servers, and the optional call-copy connection is set
 * separately per collector.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;
using System.Collections.ObjectModel;
using System.Web;
using System.Diagnostics;
using LandaRen.Core.Servers.DataAccess;

namespace LandaRen.Core.Servers
{
    /// <summary>
    /// Every database property derives from serverConnectionString, which exists only after
    /// GetServerInfo succeeds during construction.
    /// </summary>
    [Serializable]
    public class Server
    {
        /// <SUMMARY> The voicert reader userid for all servers. </SUMMARY>
        private const string VOICERT_READONLY_USERID = "voicert_READONLY";
        /// <SUMMARY> The voicert reader password for all servers. </SUMMARY>
        private const string VOICERT_READONLY_PASSWORD = "<readonly-password>";

        /// <summary>
        /// Points at the database holding server info and credentials. It is used only to look this
        /// server up, never for its own catalogs.
        /// </summary>
        private string initialConnectionStringValue = "";
        private string ipAddressTraceServerValue = "";
        private string ipAddressDatabaseValue = "";
        private string ipAddressFtpValue = "";
        private string ipAddressXmsValue = "";
        private string localTrackerVersionValue = "";
        private string machineNameValue = "";
        private string releasePointValue = "";
        /// <summary>
        /// Base string for every Build method: this server's data source with read-write
        /// credentials and VCTWeb as the catalog.
        /// </summary>
        private string serverConnectionString = "";// This will be set in GetServerInfo();
        /// <summary>
        /// -1 means no ID yet. GetServerInfo then tries to take one from the current web request.
        /// </summary>
        private int serverIDValue = -1;

        /// <summary>
        /// Stays empty until SetCallCopyConnectionString supplies a collector.
        /// </summary>
        private string callCopyConnectionString = "";
        private int callCopyServerIDValue = -1;

        private string serverNameValue = "";

        public Server()
        {
            // Registry.GetValue returns null when the key is missing, and Convert.ToInt32 turns
            // null into 0. The ID therefore ends up 0 rather than -1, and the web-request lookup
            // in GetServerInfo is skipped.
            object o = Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\RENSAVAN\Trace", "ServerID", "0");
            serverIDValue = Convert.ToInt32(o);
            // Convert.ToString(null) gives an empty string, which leaves ServerDataAccess with no
            // usable connection string.
            o = Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\RENSAVAN\Trace", "VCTWeb", "");
            initialConnectionStringValue = Convert.ToString(o);
            GetServerInfo();
        }

        /// <summary>
        /// Throws, through GetServerInfo, when no connection string can be built for serverID.
        /// </summary>
        public Server(int serverID, string connectionString)
        {
            Initialize(serverID, connectionString);
        }

        /// <SUMMARY> Init the Server instance.<SUMMARY>
        private void Initialize(int serverID, string connectionString)
        {
            serverIDValue = serverID;
            initialConnectionStringValue = connectionString;
            GetServerInfo();
        }

        /// <summary>
        /// Set as the last step of GetServerInfo by querying this server's voicert database.
        /// </summary>
        public bool IsHl7Supported { get; private set; }

        /// <summary>
        /// Each read builds a fresh string through BuildServerConnectionString, so it carries the
        /// read-write login. Only the catalog differs between these properties.
        /// </summary>
        public string VoicertDb
        {
            get
            {
                return BuildServerConnectionString("voicert");
            }
        }
        public string ReportingDB
        {
            get { return BuildServerConnectionString("reporting"); }
        }

        public string VCTWebDb
        {
            get { return BuildServerConnectionString("vctweb"); }
        }
        public string AppPerformanceDb
        {
            get { return BuildServerConnectionString("AppPerformance"); }
        }
        public string VServerDb
        {
            get { return BuildServerConnectionString("vserver"); }
        }
        /// <summary>
        /// The read-only properties keep the same data source but swap in the shared read-only
        /// login through BuildReadOnlyServerConnectionString.
        /// </summary>
        public string VoicertDb_ReadOnly
        {
            get { return BuildReadOnlyServerConnectionString("voicert"); }
        }

        public string AppPerformanceDb_ReadOnly
        {
            get { return BuildReadOnlyServerConnectionString("AppPerformance"); }
        }
        /// <summary>
        /// Points at this server's Recorder catalog, not at the separate call-copy connection.
        /// </summary>
        public string CallCopyDb_ReadOnly
        {
            get { return BuildReadOnlyServerConnectionString("Recorder"); }
        }
        public string LoggingDb_ReadOnly
        {
            get { return BuildReadOnlyServerConnectionString("Logging"); }
        }

        public string VCTWebDb_ReadOnly
        {
            get { return BuildReadOnlyServerConnectionString("vctweb"); }
        }
        public string VServerDb_ReadOnly
        {
            get { return BuildReadOnlyServerConnectionString("vserver"); }
        }

        public string CallCopyConnectionString
        {
            get { return callCopyConnectionString; }
        }

        public int CallCopyServerID
        {
            get { return callCopyServerIDValue; }
        }

        public int ServerID
        {
            get { return serverIDValue; }
        }

        public string ServerName
        {
            get { return serverNameValue; }
        }

        public string ReleasePoint
        {
            // Kept as text exactly as stored in the server row. ReleasePointVal is its numeric
            // form.
            get { return releasePointValue; }
        }

        public double ReleasePointVal
        {
            get { return Core.Utilities.Change.ToDouble(releasePointValue); }
        }

        public string MachineName
        {
            get { return machineNameValue; }
        }

        public string IPAddress
        {
            get { return ipAddressTraceServerValue; }
        }
        /// <summary>
        /// Falls back to the tracker server address when no separate database address is known. For
        /// example, an empty database value returns IPAddress.
        /// </summary>
        public string IPAddressDatabase
        {
            get
            {
                if (string.IsNullOrEmpty(ipAddressDatabaseValue))
                {
                    return ipAddressTraceServerValue;
                }
                return ipAddressDatabaseValue;
            }
        }

        /// <summary>
        /// Same fallback as IPAddressDatabase, applied to the FTP address.
        /// </summary>
        public string IPAddressFtp
        {
            get
            {
                if (string.IsNullOrEmpty(ipAddressFtpValue))
                {
                    return ipAddressTraceServerValue;
                }
                return ipAddressFtpValue;
            }
        }
        /// <summary>
        /// Same fallback as IPAddressDatabase, applied to the XMS address.
        /// </summary>
        public string IPAddressXms
        {
            get
            {
                if (string.IsNullOrEmpty(ipAddressXmsValue))
                {
                    return ipAddressTraceServerValue;
                }
                return ipAddressXmsValue;
            }
        }

        public string InitialConnectionString
        {
            get { return initialConnectionStringValue; }
        }

        public string LocalTrackerVersion
        {
            get { return localTrackerVersionValue; }
        }

        /// <summary>
        /// Starts from the base string, so data source and read-write credentials carry over, then
        /// replaces the catalog. Sets a 180-second connect timeout and a pool of at most 35
        /// connections.
        /// </summary>
        public string BuildServerConnectionString(string initialDatabase)
        {
            System.Data.SqlClient.SqlConnectionStringBuilder builder = new System.Data.SqlClient.SqlConnectionStringBuilder();
            builder.ConnectionString = serverConnectionString;
            builder.InitialCatalog = initialDatabase;
            builder.ConnectTimeout = 180;
            builder.MaxPoolSize = 35;
            return builder.ConnectionString;
        }

        /// <summary>
        /// Like BuildServerConnectionString, but it overwrites user and password with the read-only
        /// constants and caps the pool at 25.
        /// </summary>
        private string BuildReadOnlyServerConnectionString(string initialDatabase)
        {
            System.Data.SqlClient.SqlConnectionStringBuilder builder = new System.Data.SqlClient.SqlConnectionStringBuilder();
            builder.ConnectionString = serverConnectionString;
            builder.InitialCatalog = initialDatabase;
            builder.UserID = VOICERT_READONLY_USERID;
            builder.Password = VOICERT_READONLY_PASSWORD;
            builder.ConnectTimeout = 180;
            builder.MaxPoolSize = 25;
            return builder.ConnectionString;
        }

        /// <SUMMARY> Get the server credentials for connecting to the database. </SUMMARY>
        public static void GetCredentials(CredentialTypeEnum credentialTypeEnum, string connectionString, int serverID, ref string username, ref string password)
        {
            // The lookup fills the ref values. Nulls are turned into empty strings so callers can
            // test them with IsNullOrEmpty. GetServerInfo relies on an empty user name to detect
            // failure.
            ServerDataAccess sda = new ServerDataAccess(connectionString);
            sda.GetServerCredentials(serverID, credentialTypeEnum, ref username, ref password);
            if (username == null)
            {
                username = string.Empty;
            }
            if (password == null)
            {
                password = string.Empty;
            }
        }

        /// <SUMMARY> Get the default server</SUMMARY>
        public static Server GetDefaultServer(string connectionString)
        {
            // Builds a full Server, so it throws exactly as the constructor does when the default
            // ID cannot be resolved.
            var da = new ServerDataAccess(connectionString);
            return new Server(da.GetDefaultServerID(), connectionString);
        }

        /// <SUMMARY> Get the available servers collection. </SUMMARY>
        /// <PARAM name="connectionString">A connection string.</PARAM>
        public static System.Collections.ObjectModel.Collection<Server> GetUserAccessibleServers(string userID, string connectionString)
        {
            ServerDataAccess sda = new ServerDataAccess(connectionString);
            ServerDataSet.AvailableServersDataTable dt = sda.GetUserAccessibleServers(userID);
            // Capacity is the row count. Rows whose constructor throws are skipped, so the
            // returned collection can be shorter than the table.
            List<Server> serverList = new List<Server>(dt.Count);
            foreach (ServerDataSet.AvailableServersRow row in dt)
            {
                try
                {
                    //An error occurs in the constructor if the Database IP Address has a value and it cannot connect to the Database.
                    //Don't add such servers to the collection. Causes issues in Active Alarm Monitor.
                    Server server = new Server(row.ServerID, connectionString);
                    serverList.Add(server);
                }
                catch
                {
                    //If a server can't be hit don't make an issue report. Servers are in unique states and are expected to sometimes not be available.
                    //Only servers that can be hit should be in the dropdown.
                }
            }
            return new System.Collections.ObjectModel.Collection<Server>(serverList);
        }

        /// <SUMMARY> Get the available servers collection. </SUMMARY>
        /// <PARAM name="connectionString">A connection string.</PARAM>
        public static ServerDataSet.AvailableServersDataTable GetAvailableServersList(string connectionString)
        {
            ServerDataAccess sda = new ServerDataAccess(connectionString);
            return sda.GetAvailableServers();
        }

        /// <SUMMARY> Get the available servers collection with state. </SUMMARY>
        /// <PARAM name="connectionString">A connection string.</PARAM>
        public static ServerDataSet.AvailableServersWithStateDataTable GetAvailableServersListWithState(string connectionString)
        {
            ServerDataAccess sda = new ServerDataAccess(connectionString);
            return sda.GetAvailableServersWithState();
        }

        /// <SUMMARY> Get the available servers collection using the releases. This will allow multiple releases to be requested in a single database hit.</SUMMARY>
        /// <PARAM name="connectionString">A connection string.</PARAM>
        /// <PARAM name="releasePoints">A release points (5.32).</PARAM>
        public static ServerDataSet.AvailableServersDataTable GetAvailableServersList(string connectionString, string[] releasePoints)
        {
            // Copying through a List hands the data access a new array rather than the caller's. A
            // null releasePoints throws ArgumentNullException here.
            List<string> releasePointList = new List<string>(releasePoints);
            ServerDataAccess sda = new ServerDataAccess(connectionString);
            return sda.GetAvailableServers(releasePointList.ToArray());
        }
        /// <SUMMARY> Get the available servers collection for the release. <SUMMARY>
        /// <PARAM name="releasePoints">A release points (5.32).</PARAM>
        public ServerDataSet.AvailableServersDataTable GetAvailableServersList(string[] releasePoints)
        {
            List<string> releasePointList = new List<string>(releasePoints);
            // Queries through this server's VCTWeb database with its read-write login instead of a
            // caller-supplied connection string.
            ServerDataAccess sda = new ServerDataAccess(VCTWebDb);
            return sda.GetAvailableServers(releasePointList.ToArray());
        }

        public ServerDataSet.AvailableServersDataTable GetAvailableServersList()
        {
            ServerDataAccess sda = new ServerDataAccess(VCTWebDb);
            return sda.GetAvailableServers();
        }

        /// <SUMMARY> Get the server name and IP address.</SUMMARY>
        private void GetServerInfo()
        {
            // This is new. we only use WebRequest.TrackerServerID from the herkuniversal redirect page for this value. Also not used in MACompact...   
            if (ServerID == -1 && !String.IsNullOrEmpty(HttpRuntime.AppDomainAppVirtualPath))
            {
                // Runs only when no ID was given and the code is hosted in an ASP.NET app. A
                // missing TrackerServerID converts from null to 0. A non-numeric value, or no
                // current HttpContext, throws and resets the ID to -1.
                try
                {
                    serverIDValue = Convert.ToInt32(HttpContext.Current.Request["TrackerServerID"]);
                }
                catch
                {
                    serverIDValue = -1;
                }
            }

            // Stays empty when the server row cannot be read. That later causes the "Cannot build
            // connectionstring" exception.
            string dataSourceString = string.Empty;

            System.Data.SqlClient.SqlConnectionStringBuilder builder = new System.Data.SqlClient.SqlConnectionStringBuilder();
            ServerDataAccess da = new ServerDataAccess(initialConnectionStringValue);
            try
            {
                var serverInfoDataTable = da.GetServerInfo(ServerID);
                // Thrown into the outer catch, which only logs it. The constructor then fails
                // further down because dataSourceString is still empty.
                if (serverInfoDataTable.Rows.Count == 0)
                    throw new Exception("No server found.");

                ServerDataSet.ServerInfoRow serverInfoRow = (ServerDataSet.ServerInfoRow)serverInfoDataTable.Rows[0];
                releasePointValue = serverInfoRow.ReleasePoint;
                ipAddressTraceServerValue = serverInfoRow.IPAddress;
                serverNameValue = serverInfoRow.ServerName;
                machineNameValue = serverInfoRow.MachineName;
                localTrackerVersionValue = serverInfoRow.IsLocalTrackerVersionNull() ? string.Empty : serverInfoRow.LocalTrackerVersion;

                // Any of the three lookups can fail. Values already assigned stay, and the rest
                // remain empty and fall back to the tracker address through their properties.
                try
                {
                    //This will throw an error when the server doesn't know about the new release with server 
                    //IP address information defined.
                    ipAddressDatabaseValue = da.GetDatabaseIP(ServerID);
                    ipAddressFtpValue = da.GetFtpServerIP(ServerID);
                    ipAddressXmsValue = da.GetXmsServerIP(ServerID);
                }
                catch (Exception exc)
                {
                    Utilities.Log.LogEvent(-1, "Server.cs.GetServerInfo()", Core.Exceptions.ExceptionHelper.ExceptionAsText(exc), TraceEventType.Error, null);

                    //Only fall back to tracker server if database has not value.
                    if (string.IsNullOrEmpty(ipAddressDatabaseValue))
                    {
                        ipAddressDatabaseValue = ipAddressTraceServerValue;
                    }
                }

                // The data source is composed from the database address, a non-default port and an
                // instance. For example, port 1444 and instance INST give "db,1444\INST". Port 0,
                // 1433 or null leaves just the address.
                dataSourceString = IPAddressDatabase;
                int? sqlPort = serverInfoRow.IsSQLPortNull() ? (int?)null : serverInfoRow.SQLPort;
                if (sqlPort.HasValue && sqlPort.Value != 0 && sqlPort.Value != 1433)
                    dataSourceString = string.Format("{0},{1}", IPAddressDatabase, sqlPort);
                if (!serverInfoRow.IsSQLInstanceNull() && !string.IsNullOrEmpty(serverInfoRow.SQLInstance))
                    dataSourceString = string.Format(@"{0}\{1}", dataSourceString, serverInfoRow.SQLInstance);
            }
            catch (Exception exc)
            {
                Utilities.Log.LogEvent(-1, "Server.cs.GetServerInfo", Core.Exceptions.ExceptionHelper.ExceptionAsText(exc), TraceEventType.Error, null);
            }

            if (!string.IsNullOrEmpty(dataSourceString))
            {
                string username = string.Empty;
                string password = string.Empty;
                // Read-write credentials are looked up through the initial connection string, not
                // the server's own database.
                GetCredentials(CredentialTypeEnum.DataRW, InitialConnectionString, serverIDValue, ref username, ref password);
                builder.DataSource = dataSourceString;
                // VCTWeb is the base catalog. Every Build method overrides it.
                builder.InitialCatalog = "VCTWeb";
                builder.UserID = username;
                builder.Password = password;
            }

            string connectionStr;
            // An empty user name means either no data source was built or the credential lookup
            // returned nothing. Both cases throw out of the constructor, and IDs below 1 are
            // logged as a setup problem.
            if (!string.IsNullOrEmpty(builder.UserID))
            {
                connectionStr = builder.ToString();
            }
            else
            {
                if (ServerID < 1)
                {
                    Utilities.Log.LogEvent(-1, "Server.cs.GetServerInfo()", "Invalid server ID; check setup for users without a default server assigned.", TraceEventType.Critical, null);
                }
                else
                {
                    Utilities.Log.LogEvent(-1, "Server.cs.GetServerInfo()", string.Concat("Cannot build connectionstring for ServerID:", ServerID.ToString()), System.Diagnostics.TraceEventType.Critical, null);
                }

                throw new Exception("Cannot build connectionstring for ServerID:" + ServerID.ToString());
            }
            // Must be stored before the HL7 check, because VoicertDb builds from
            // serverConnectionString.
            serverConnectionString = connectionStr;


            //Set HL7 information
            ServerDataAccess da2 = new ServerDataAccess(VoicertDb);
            // Not inside any try block, so a failure here also fails construction.
            IsHl7Supported = da2.GetHl7Status();
        }

        #region Other functions

        /// <SUMMARY> Copy server passwords from this server. </SUMMARY>
        /// <PARAM name="connectionString">The connetion to the new server</PARAM>
        /// <PARAM name="destinationServerID">The server id of the new server. </PARAM>
        public void CopyPasswords(string connectionString, int destinationServerID)
        {
            // Reads the two password byte arrays for this server through its VCTWeb database. The
            // destination is written only when that read reports success; otherwise the method
            // does nothing.
            ServerDataAccess da = new ServerDataAccess(VCTWebDb);
            byte[] passwordCodes1;
            byte[] passwordCodes2;
            if (da.GetPasswordBytes(this.serverIDValue, out passwordCodes1, out passwordCodes2))
            {
                ServerDataAccess sda = new ServerDataAccess(connectionString);
                sda.SetServerInfoPasswords(destinationServerID, passwordCodes1, passwordCodes2);
            }
        }

        /// <summary>
        /// Sets an optional connection to another database for goverment auto calibration that is on a different server than the rest of VoicertDb, etc.
        /// </summary>
        public void SetCallCopyConnectionString(CallCopyCollector collector, int connectionTimeout)
        {
            // Targets the collector's Recorder catalog with the collector's own SQL login, port
            // and instance, independent of this server's base string.
            this.callCopyConnectionString = GetSQLConnectionString(collector.IPAddress, "Recorder", collector.SQLUserID, collector.SQLPassword, collector.SQLPort, collector.SQLInstance, connectionTimeout);
            this.callCopyServerIDValue = collector.CollectorID;
        }

        public void ClearCallCopyConnectionString()
        {
            // Only the string is cleared. CallCopyServerID keeps the last collector ID.
            this.callCopyConnectionString = string.Empty;
        }

        /// <summary>
        /// We don't have this information in the server info table.
        /// </summary>
        public string GetSQLConnectionString(string ipAddress, string initialCatalog, string sqlUserName, string sqlPassword, int? sqlPort, string sqlInstance, int? connectionTimeout)
        {
            // Composes the data source the same way GetServerInfo does: the port is appended
            // unless it is 0, 1433 or null, and the instance is added after a backslash.
            string dataSourceString = ipAddress;
            if (sqlPort.HasValue && sqlPort.Value != 0 && sqlPort.Value != 1433)
                dataSourceString = string.Format("{0},{1}", ipAddress, sqlPort);
            if (!string.IsNullOrEmpty(sqlInstance))
                dataSourceString = string.Format(@"{0}\{1}", dataSourceString, sqlInstance);

            int timeout;
            // A timeout that converts to a positive value is used as given. Otherwise the connect
            // timeout is 120 seconds.
            if (Utilities.Change.ToInt(connectionTimeout, 0) > 0)
            {
                timeout = connectionTimeout.Value;
            }
            else
            {
                timeout = 120; //Set default timeout.
            }

            // The pool is capped at 25, matching the read-only strings.
            return new System.Data.SqlClient.SqlConnectionStringBuilder
            {
                DataSource = dataSourceString,
                UserID = sqlUserName,
                Password = sqlPassword,
                InitialCatalog = initialCatalog,
                ConnectTimeout = timeout,
                MaxPoolSize = 25
            }.ConnectionString;
        }

        #endregion
    }

}
