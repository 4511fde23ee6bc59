/*
 * Reads and writes department master rows through the Enterprise Library SqlDatabase wrapper,
 * creating a new database object from ConnectionString on each call. Queries either fill DataSets
 * or return a scalar. Insert and update report success through an IsSuccess output parameter that
 * the SQL batch sets. Update and Delete run several statements in one transaction, so that teams
 * (and flags, on update) that reference a department follow its ID change or lose the reference
 * when the department is deleted.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;


namespace LandaRen.Core.Departments.DataAccess
{
	public class DepartmentDataAccess
	{
		#region Constructer
		public string ConnectionString
		{
			get; 
			set;
		}

		public DepartmentDataAccess(string connectionString)
		{
			this.ConnectionString = connectionString;
		}
		#endregion
		#region GetDepartmentList
		/// <summary>
		/// Fills the caller's DataSet under the "Department" table, ordered by name; an empty
		/// hospitalList adds no WHERE clause, so every department is returned.
		/// </summary>
		public void GetDepartmentList(List<string> hospitalList, ref DataSet ds)
		{
			//
			// Build Statement
			//
			StringBuilder cmdString = new StringBuilder();
			cmdString.Append("SELECT DepartmentID, DepartmentName FROM DepartmentMaster ");
			if (hospitalList.Count > 0)
			{
				// Each hospital gets its own named parameter, which keeps the values out of the
				// SQL text; for example, three IDs give WHERE HospitalID in
				// (@HospitalID0,@HospitalID1,@HospitalID2).
				string[] parameterNames = new string[hospitalList.Count];
				for (int i = 0; i < parameterNames.Length; i++)
					parameterNames[i] = "@HospitalID" + i;
                cmdString.AppendFormat("WHERE HospitalID in ({0})", string.Join(",", parameterNames)); 
			}
			cmdString.Append(" ORDER BY DepartmentName");

			//
			// Get Contents
			//
			SqlDatabase db = new SqlDatabase(ConnectionString);
			DbCommand cmd = db.GetSqlStringCommand(cmdString.ToString());
			// These parameter names must match the placeholders built above by index, here written
			// without the @ prefix.
			for (int i = 0; i < hospitalList.Count; i++)
				db.AddInParameter(cmd, "HospitalID" + i, DbType.String, hospitalList[i]);
			db.LoadDataSet(cmd, ds, "Department");
		}
		#endregion
		#region GetDescription
		public string GetDescription(string departmentID)
		{
			SqlDatabase db = new SqlDatabase(ConnectionString);
			DbCommand cmd = db.GetSqlStringCommand("SELECT DepartmentName FROM DepartmentMaster WHERE DepartmentID = @DepartmentID");
			db.AddInParameter(cmd, "DepartmentID", System.Data.DbType.String, departmentID);
			// The as-cast gives null when no row matches or the name is not a string.
			return db.ExecuteScalar(cmd) as string;
		}
		#endregion
		#region GetDepartments
		public DepartmentDataSet.DepartmentsDataTable GetDepartments()
		{
			//
			// Build Statement
			//
			SqlDatabase db = new SqlDatabase(ConnectionString);
			// The left join keeps departments that have no matching hospital, leaving the hospital
			// columns null in the typed table.
			DbCommand cmd = db.GetSqlStringCommand(
			@"
			SELECT
				D.DepartmentID, 
				D.DepartmentName,
				H.HospitalID,
				H.HospitalName
			FROM DepartmentMaster D
				LEFT JOIN HospitalMaster H
					ON D.HospitalID = H.HospitalID
			ORDER BY D.DepartmentName");

			//
			// Get Contents
			//
			DepartmentDataSet ds = new DepartmentDataSet();
			db.LoadDataSet(cmd, ds, ds.Departments.TableName);
			return ds.Departments;
		}
		#endregion
		#region AddDepartment
		public bool AddDepartment(string departmentID, string departmentName, string hospitalID)
		{
			SqlDatabase db = new SqlDatabase(ConnectionString);
			// The batch counts rows that already use this ID and inserts only when there are none,
			// setting IsSuccess to 1; a duplicate ID leaves it at 0, so the method returns false.
			DbCommand cmd = db.GetSqlStringCommand(@"
DECLARE @MyCount smallint

SET @IsSuccess = 0
SET @MyCount = (SELECT COUNT(*) FROM DepartmentMaster where DepartmentID = @DepartmentID)

IF @MyCount = 0
BEGIN
	SET @IsSuccess = 1
INSERT INTO [VoiCert].[dbo].[DepartmentMaster]
           ([DepartmentID]
           ,[HospitalID]
           ,[DepartmentName])
     VALUES
           (@DepartmentID
           ,@HospitalID
           ,@DepartmentName)
END");
			db.AddInParameter(cmd, "DepartmentID", DbType.String, departmentID);
			db.AddInParameter(cmd, "HospitalID", DbType.String, hospitalID);
			db.AddInParameter(cmd, "DepartmentName", DbType.String, departmentName);
			// The batch sets @IsSuccess without declaring it, so this output parameter must be
			// added before execution.
			db.AddOutParameter(cmd, "IsSuccess", DbType.Boolean, 1);
			db.ExecuteNonQuery(cmd);
			return (bool)db.GetParameterValue(cmd, "IsSuccess");
		}
		#endregion
		#region Update
		public bool Update
			(
			string departmentID,
			string updatedDepartmentID,
			string updatedDepartmentName,
			string updatedHospitalID)
		{
			SqlDatabase db = new SqlDatabase(ConnectionString);
			using (DbConnection con = db.CreateConnection())
			{
				// The connection is opened explicitly so that the master, team and flag updates
				// can share one transaction.
				con.Open();
				DbTransaction trans = con.BeginTransaction();
				try
				{
					// When the ID is unchanged, the duplicate check is skipped; when the new ID
					// already exists, IsSuccess stays 0 and no row is updated.
					DbCommand cmd = db.GetSqlStringCommand(@"
DECLARE @MyCount smallint

SET @IsSuccess = 0

IF @DepartmentID <> @NewDepartmentID
BEGIN
	SET @MyCount = (SELECT COUNT(*) FROM DepartmentMaster where DepartmentID = @NewDepartmentID)
END

IF @DepartmentID = @NewDepartmentID
BEGIN
	SET @MyCount = 0
END

IF @MyCount = 0
BEGIN
UPDATE [VoiCert].[dbo].[DepartmentMaster]
   SET [DepartmentID] = @NewDepartmentID
      ,[HospitalID] = @NewHospitalID
      ,[DepartmentName] = @NewDepartmentName
 WHERE DepartmentID = @DepartmentID

	SET @IsSuccess = 1
END
");
					db.AddInParameter(cmd, "DepartmentID", DbType.String, departmentID);
					db.AddInParameter(cmd, "NewDepartmentID", DbType.String, updatedDepartmentID);
					db.AddInParameter(cmd, "NewDepartmentName", DbType.String, updatedDepartmentName);
					db.AddInParameter(cmd, "NewHospitalID", DbType.String, updatedHospitalID);
					db.AddOutParameter(cmd, "IsSuccess", DbType.Boolean, 1);
					db.ExecuteNonQuery(cmd, trans);
					bool isSuccess = (bool)db.GetParameterValue(cmd, "IsSuccess");
					// Nothing was changed on this path, so the commit just ends the transaction
					// before the method returns false.
					if (!isSuccess)
					{
						trans.Commit();
						return false;
					}
					//
					// Update Team
					//
					DbCommand teamCmd = db.GetSqlStringCommand(@"
UPDATE TeamMaster
	SET DepartmentID = @NewDepartmentID,
	LastUpdate = getdate()
WHERE DepartmentID = @DepartmentID 
");
					db.AddInParameter(teamCmd, "DepartmentID", DbType.String, departmentID);
					db.AddInParameter(teamCmd, "NewDepartmentID", DbType.String, updatedDepartmentID);
					db.ExecuteNonQuery(teamCmd, trans);
					//
					// Update Flags
					//
					DbCommand flagCmd = db.GetSqlStringCommand(@"
UPDATE FlagMaster
	SET DepartmentID = @NewDepartmentID,
	LastUpdate = getdate()
WHERE DepartmentID = @DepartmentID 
");
					db.AddInParameter(flagCmd, "DepartmentID", DbType.String, departmentID);
					db.AddInParameter(flagCmd, "NewDepartmentID", DbType.String, updatedDepartmentID);
					db.ExecuteNonQuery(flagCmd, trans);

					trans.Commit();
					return true;
				}
				catch
				{
					// Any exception rolls back every statement run so far in the transaction and
					// is reported as false rather than rethrown.
					trans.Rollback();
					return false;
				}
			}
		}
		#endregion
		#region Delete
		/// <summary>
		/// Deletes the department and sets DepartmentID to null on its teams, both in one
		/// transaction; flags are not changed here.
		/// </summary>
		public void Delete(string departmentID)
		{
			SqlDatabase db = new SqlDatabase(ConnectionString);
			using (DbConnection con = db.CreateConnection())
			{
				con.Open();
				DbTransaction trans = con.BeginTransaction();
				try
				{
					DbCommand cmd = db.GetSqlStringCommand("DELETE FROM DepartmentMaster WHERE DepartmentID = @DepartmentID");
					db.AddInParameter(cmd, "DepartmentID", DbType.String, departmentID);
					db.ExecuteNonQuery(cmd, trans);
					//
					// Update Team
					//
					DbCommand teamCmd = db.GetSqlStringCommand(@"
UPDATE TeamMaster
	SET DepartmentID = null,
	LastUpdate = getdate()
WHERE DepartmentID = @DepartmentID");
					db.AddInParameter(teamCmd, "DepartmentID", DbType.String, departmentID);
					db.ExecuteNonQuery(teamCmd, trans);
					trans.Commit();
				}
				catch
				{
					// Failures are rolled back and then rethrown to the caller.
					trans.Rollback();
					throw;
				}
			}
		}
		#endregion
	}
}
