using System;
using System.Data;
using System.Runtime.Serialization;

namespace LandaRen.Core.Servers.DataAccess
{
	/// <summary>
	/// Typed DataSet of the ServerInfo rows that ServerDataAccess loads.
	/// </summary>
	[Serializable]
	public class ServerDataSet : DataSet
	{
		public ServerDataSet()
		{
			DataSetName = "ServerDataSet";
			InitClass();
		}

		protected ServerDataSet(SerializationInfo info, StreamingContext context)
			: base(info, context, false)
		{
			InitClass();
			GetSerializationData(info, context);
		}

		public ServerInfoDataTable ServerInfo
		{
			get { return (ServerInfoDataTable)Tables["ServerInfo"]; }
		}

		public AvailableServersDataTable AvailableServers
		{
			get { return (AvailableServersDataTable)Tables["AvailableServers"]; }
		}

		public AvailableServersWithStateDataTable AvailableServersWithState
		{
			get { return (AvailableServersWithStateDataTable)Tables["AvailableServersWithState"]; }
		}

		private void InitClass()
		{
			Tables.Add(new ServerInfoDataTable());
			Tables.Add(new AvailableServersDataTable());
			Tables.Add(new AvailableServersWithStateDataTable());
		}

		private static void AddColumns(DataTable table, Type type, params string[] names)
		{
			foreach (string name in names)
				table.Columns.Add(name, type);
		}

		[Serializable]
		public class ServerInfoDataTable : TypedTableBase<ServerInfoRow>
		{
			public ServerInfoDataTable()
			{
				TableName = "ServerInfo";
				AddColumns(this, typeof(int), "ServerID", "SQLPort");
				AddColumns(this, typeof(string), "ServerName", "IPAddress", "MachineName", "ReleasePoint", "LocalTrackerVersion", "SQLInstance");
			}

			protected ServerInfoDataTable(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
			}

			protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
			{
				return new ServerInfoRow(builder);
			}

			protected override Type GetRowType()
			{
				return typeof(ServerInfoRow);
			}
		}

		public class ServerInfoRow : DataRow
		{
			internal ServerInfoRow(DataRowBuilder builder)
				: base(builder)
			{
			}

			public string ServerName { get { return this.Field<string>("ServerName"); } }
			public string IPAddress { get { return this.Field<string>("IPAddress"); } }
			public string MachineName { get { return this.Field<string>("MachineName"); } }
			public string ReleasePoint { get { return this.Field<string>("ReleasePoint"); } }
			public string LocalTrackerVersion { get { return this.Field<string>("LocalTrackerVersion"); } }
			public int SQLPort { get { return this.Field<int>("SQLPort"); } }
			public string SQLInstance { get { return this.Field<string>("SQLInstance"); } }

			public bool IsLocalTrackerVersionNull() { return IsNull("LocalTrackerVersion"); }
			public bool IsSQLPortNull() { return IsNull("SQLPort"); }
			public bool IsSQLInstanceNull() { return IsNull("SQLInstance"); }
		}

		[Serializable]
		public class AvailableServersDataTable : TypedTableBase<AvailableServersRow>
		{
			public AvailableServersDataTable()
			{
				TableName = "AvailableServers";
				AddColumns(this, typeof(int), "ServerID");
				AddColumns(this, typeof(string), "ServerName", "ReleasePoint");
			}

			protected AvailableServersDataTable(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
			}

			public int Count
			{
				get { return Rows.Count; }
			}

			protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
			{
				return new AvailableServersRow(builder);
			}

			protected override Type GetRowType()
			{
				return typeof(AvailableServersRow);
			}
		}

		public class AvailableServersRow : DataRow
		{
			internal AvailableServersRow(DataRowBuilder builder)
				: base(builder)
			{
			}

			public int ServerID { get { return this.Field<int>("ServerID"); } }
		}

		/// <summary>
		/// The available servers with the state each is in.
		/// </summary>
		[Serializable]
		public class AvailableServersWithStateDataTable : TypedTableBase<DataRow>
		{
			public AvailableServersWithStateDataTable()
			{
				TableName = "AvailableServersWithState";
				AddColumns(this, typeof(int), "ServerID");
				AddColumns(this, typeof(string), "ServerName", "ReleasePoint", "State");
			}

			protected AvailableServersWithStateDataTable(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
			}
		}
	}
}
