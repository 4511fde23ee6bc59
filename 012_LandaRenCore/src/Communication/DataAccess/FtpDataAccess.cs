using System;
using System.Data;
using System.Data.SqlClient;
using Dapper;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using System.Linq;
using LandaRen.Core.Servers;

namespace LandaRen.Core.Communication.DataAccess
{
	public class FtpDataAccess
	{
		public string ConnectionString { get; set; }

		public FtpDataAccess(string connectionString)
		{
			ConnectionString = connectionString;
		}

		/// <summary>
		/// Returns the current IP Address for the passed server
		/// </summary>
		public IpPort GetIPAddress(int serverID)
		{
			// Any exception from the first query, including no row found via First(), triggers the
			// fallback to the general IPAddress column; the fallback throws if the server row does
			// not exist.
			try {
				using (var connection = new SqlConnection(ConnectionString)) {
					connection.Open();
					// The port is always the constant 21 from the query, never read from the
					// table.
					return connection.Query<IpPort>("SELECT IPAddressFtp as IPAddress, 21 as FTPPort FROM ServerInfo WHERE ServerID = @ServerID", new { ServerID = serverID }).First();
				}
			} catch {
				using (var connection = new SqlConnection(ConnectionString)) {
					connection.Open();
					return connection.Query<IpPort>("SELECT IPAddress, 21 as FTPPort FROM ServerInfo WHERE ServerID = @ServerID", new { ServerID = serverID }).First();
				}
			}
		}

		/// <summary>
		/// Gets the access credentials for the passed server.
		/// </summary>
		/// <param name="serverID">The server ID.</param> 
		/// <param name="access">The access type.</param>
		/// <param name="username">The username of this server FTP account.</param>
		/// <param name="password">The password of this server FTP account.</param>
		public void GetServerCredentials(int serverID, CredentialTypeEnum access, ref string username, ref string password)
		{
			SqlDatabase db = new SqlDatabase(ConnectionString);
			var cmd = db.GetStoredProcCommand("dbo.GetCredentialsForServer");
			db.AddInParameter(cmd, "ServerID", DbType.Int32, serverID);
			// The enum's name, not its numeric value, is passed as the Access parameter.
			db.AddInParameter(cmd, "Access", DbType.String, access.ToString());
			// Output values longer than the declared 20 characters are cut off by the parameter
			// size.
			db.AddOutParameter(cmd, "Username", DbType.String, 20);
			db.AddOutParameter(cmd, "Password", DbType.String, 20);
			db.ExecuteNonQuery(cmd);

			// A database NULL output becomes null here through the as cast.
			username = db.GetParameterValue(cmd, "Username") as string;
			password = db.GetParameterValue(cmd, "Password") as string;
		}
	}

	public class IpPort
	{
		public string IPAddress { get; set; }
		public int FTPPort { get; set; }
	}
}
