using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using LandaRen.Core.Communication.DataAccess;
using LandaRen.Core.Utilities;

namespace LandaRen.Core.Servers.DataAccess
{
	/// <summary>
	/// Reads the ServerInfo table of the database the connection string names. Each call opens its
	/// own SqlDatabase.
	/// </summary>
	public class ServerDataAccess
	{
		public string ConnectionString { get; set; }

		public ServerDataAccess(string connectionString)
		{
			ConnectionString = connectionString;
		}

		/// <summary>
		/// Same stored procedure as the FTP credentials, with the credential type as its Access.
		/// </summary>
		public void GetServerCredentials(int serverID, CredentialTypeEnum credentialType, ref string username, ref string password)
		{
			new FtpDataAccess(ConnectionString).GetServerCredentials(serverID, credentialType, ref username, ref password);
		}

		/// <summary>
		/// The lowest server ID marked as default; 0 when none is.
		/// </summary>
		public int GetDefaultServerID()
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand("SELECT MIN(ServerID) FROM ServerInfo WHERE IsDefault = 1");
			return Change.ToInt(db.ExecuteScalar(cmd), 0);
		}

		public ServerDataSet.ServerInfoDataTable GetServerInfo(int serverID)
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand(@"
SELECT ServerID, ServerName, IPAddress, MachineName, ReleasePoint, LocalTrackerVersion, SQLPort, SQLInstance
FROM ServerInfo
WHERE ServerID = @ServerID");
			db.AddInParameter(cmd, "ServerID", DbType.Int32, serverID);

			var ds = new ServerDataSet();
			db.LoadDataSet(cmd, ds, ds.ServerInfo.TableName);
			return ds.ServerInfo;
		}

		public string GetDatabaseIP(int serverID)
		{
			return GetServerColumn(serverID, "IPAddressDatabase");
		}

		public string GetFtpServerIP(int serverID)
		{
			return GetServerColumn(serverID, "IPAddressFtp");
		}

		public string GetXmsServerIP(int serverID)
		{
			return GetServerColumn(serverID, "IPAddressXms");
		}

		/// <summary>
		/// A column that older releases lack makes the query throw, which the caller expects.
		/// </summary>
		private string GetServerColumn(int serverID, string columnName)
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand(string.Format("SELECT {0} FROM ServerInfo WHERE ServerID = @ServerID", columnName));
			db.AddInParameter(cmd, "ServerID", DbType.Int32, serverID);
			return db.ExecuteScalar(cmd) as string;
		}

		public ServerDataSet.AvailableServersDataTable GetAvailableServers()
		{
			return GetAvailableServers(new string[0]);
		}

		/// <summary>
		/// Only the servers at one of the release points; all servers when none is given.
		/// </summary>
		public ServerDataSet.AvailableServersDataTable GetAvailableServers(string[] releasePoints)
		{
			var db = new SqlDatabase(ConnectionString);
			var names = releasePoints.Select((releasePoint, i) => "@ReleasePoint" + i).ToArray();
			var cmd = db.GetSqlStringCommand("SELECT ServerID, ServerName, ReleasePoint FROM ServerInfo"
				+ (names.Length > 0 ? " WHERE ReleasePoint IN (" + string.Join(",", names) + ")" : "")
				+ " ORDER BY ServerName");
			for (int i = 0; i < releasePoints.Length; i++)
				db.AddInParameter(cmd, "ReleasePoint" + i, DbType.String, releasePoints[i]);
			return LoadAvailableServers(db, cmd);
		}

		public ServerDataSet.AvailableServersDataTable GetUserAccessibleServers(string userID)
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand(@"
SELECT S.ServerID, S.ServerName, S.ReleasePoint
FROM ServerInfo S
	INNER JOIN UserServers U
		ON S.ServerID = U.ServerID
WHERE U.UserID = @UserID
ORDER BY S.ServerName");
			db.AddInParameter(cmd, "UserID", DbType.String, userID);
			return LoadAvailableServers(db, cmd);
		}

		private static ServerDataSet.AvailableServersDataTable LoadAvailableServers(SqlDatabase db, DbCommand cmd)
		{
			var ds = new ServerDataSet();
			db.LoadDataSet(cmd, ds, ds.AvailableServers.TableName);
			return ds.AvailableServers;
		}

		public ServerDataSet.AvailableServersWithStateDataTable GetAvailableServersWithState()
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand("SELECT ServerID, ServerName, ReleasePoint, State FROM ServerInfo ORDER BY ServerName");
			var ds = new ServerDataSet();
			db.LoadDataSet(cmd, ds, ds.AvailableServersWithState.TableName);
			return ds.AvailableServersWithState;
		}

		/// <summary>
		/// HL7 is supported where the server's Voicert database holds the HL7 visits table.
		/// </summary>
		public bool GetHl7Status()
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand("SELECT count(1) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[HL7_Visits]') AND type in (N'U');");
			return Change.ToInt(db.ExecuteScalar(cmd), 0) > 0;
		}

		/// <summary>
		/// The two encrypted password columns of the server; false when there is no such server.
		/// </summary>
		public bool GetPasswordBytes(int serverID, out byte[] passwordCodes1, out byte[] passwordCodes2)
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand("SELECT PasswordCodes1, PasswordCodes2 FROM ServerInfo WHERE ServerID = @ServerID");
			db.AddInParameter(cmd, "ServerID", DbType.Int32, serverID);
			using (IDataReader reader = db.ExecuteReader(cmd))
			{
				passwordCodes1 = passwordCodes2 = null;
				if (!reader.Read())
					return false;
				passwordCodes1 = reader.IsDBNull(0) ? null : (byte[])reader[0];
				passwordCodes2 = reader.IsDBNull(1) ? null : (byte[])reader[1];
				return true;
			}
		}

		public void SetServerInfoPasswords(int serverID, byte[] passwordCodes1, byte[] passwordCodes2)
		{
			var db = new SqlDatabase(ConnectionString);
			var cmd = db.GetSqlStringCommand("UPDATE ServerInfo SET PasswordCodes1 = @PasswordCodes1, PasswordCodes2 = @PasswordCodes2 WHERE ServerID = @ServerID");
			db.AddInParameter(cmd, "ServerID", DbType.Int32, serverID);
			db.AddInParameter(cmd, "PasswordCodes1", DbType.Binary, passwordCodes1);
			db.AddInParameter(cmd, "PasswordCodes2", DbType.Binary, passwordCodes2);
			db.ExecuteNonQuery(cmd);
		}
	}
}
