using System;
using System.Data;
using System.Runtime.Serialization;

namespace LandaRen.Core.Flags.DataAccess
{
	/// <summary>
	/// Typed DataSet of the FlagMaster rows that FlagDataAccess loads. Serializable, so a table of it
	/// can travel inside a web service response through BinaryFormatter.
	/// </summary>
	[Serializable]
	public class FlagDataSet : DataSet
	{
		public FlagDataSet()
		{
			DataSetName = "FlagDataSet";
			InitClass();
		}

		protected FlagDataSet(SerializationInfo info, StreamingContext context)
			: base(info, context, false)
		{
			InitClass();
			GetSerializationData(info, context);
		}

		public ApplicationFlagsDataTable ApplicationFlags
		{
			get { return (ApplicationFlagsDataTable)Tables["ApplicationFlags"]; }
		}

		public UserHDTFlagsDataTable UserHDTFlags
		{
			get { return (UserHDTFlagsDataTable)Tables["UserHDTFlags"]; }
		}

		private void InitClass()
		{
			Tables.Add(new ApplicationFlagsDataTable());
			Tables.Add(new UserHDTFlagsDataTable());
		}

		/// <summary>
		/// The columns of a flag row that both tables share, as FlagDataAccess selects them.
		/// </summary>
		private static void AddFlagColumns(DataTable table)
		{
			foreach (string name in new[] { "FlagName", "UserID", "HospitalID", "DepartmentID", "TeamID", "Value_1", "Value_2", "Value_3" })
				table.Columns.Add(name, typeof(string));
			table.Columns.Add("CreateDate", typeof(DateTime));
			table.Columns.Add("LastUpdate", typeof(DateTime));
		}

		/// <summary>
		/// Flags with the display names of their user, team, department and hospital.
		/// </summary>
		[Serializable]
		public class ApplicationFlagsDataTable : TypedTableBase<ApplicationFlagsRow>
		{
			public ApplicationFlagsDataTable()
			{
				TableName = "ApplicationFlags";
				AddFlagColumns(this);
				foreach (string name in new[] { "UserName", "TeamName", "DepartmentName", "HospitalName" })
					Columns.Add(name, typeof(string));
			}

			protected ApplicationFlagsDataTable(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
			}

			public int Count
			{
				get { return Rows.Count; }
			}

			public ApplicationFlagsRow this[int index]
			{
				get { return (ApplicationFlagsRow)Rows[index]; }
			}

			protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
			{
				return new ApplicationFlagsRow(builder);
			}

			protected override Type GetRowType()
			{
				return typeof(ApplicationFlagsRow);
			}
		}

		public class ApplicationFlagsRow : DataRow
		{
			internal ApplicationFlagsRow(DataRowBuilder builder)
				: base(builder)
			{
			}

			public string FlagName
			{
				get { return this.Field<string>("FlagName"); }
				set { this["FlagName"] = value; }
			}

			public string Value_1
			{
				get { return this.Field<string>("Value_1"); }
				set { this["Value_1"] = value; }
			}
		}

		/// <summary>
		/// Flags that reach a user directly or through the user's teams, departments and hospitals.
		/// </summary>
		[Serializable]
		public class UserHDTFlagsDataTable : TypedTableBase<UserHDTFlagsRow>
		{
			public UserHDTFlagsDataTable()
			{
				TableName = "UserHDTFlags";
				AddFlagColumns(this);
			}

			protected UserHDTFlagsDataTable(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
			}

			public int Count
			{
				get { return Rows.Count; }
			}

			public UserHDTFlagsRow this[int index]
			{
				get { return (UserHDTFlagsRow)Rows[index]; }
			}

			protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
			{
				return new UserHDTFlagsRow(builder);
			}

			protected override Type GetRowType()
			{
				return typeof(UserHDTFlagsRow);
			}
		}

		public class UserHDTFlagsRow : DataRow
		{
			internal UserHDTFlagsRow(DataRowBuilder builder)
				: base(builder)
			{
			}
		}
	}
}
