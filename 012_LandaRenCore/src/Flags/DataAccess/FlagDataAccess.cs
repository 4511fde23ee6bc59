/*
 * Reads and writes rows of the FlagMaster table, where each flag holds up to three string values
 * and is scoped by user, team, department and hospital, with '!ALL' in a scope column matching
 * every value. Every method builds a new SqlDatabase from ConnectionString, runs one command (two
 * in CopyUserFlags), and either returns nothing or fills a fresh FlagDataSet and returns one of
 * its tables. The HDT queries resolve which rows apply to one user through that user's RHATeam
 * teams. The ApplicationFlags queries return rows with display names joined in. No state is kept
 * between calls except the connection string.
 */
using System;
using System.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace LandaRen.Core.Flags.DataAccess
{
	public class FlagDataAccess
	{
		/// <summary>
		/// Read at the start of every call, so changing it affects only later calls.
		/// </summary>
		public string ConnectionString { get; set; }

		public FlagDataAccess(string connectionString)
		{
			ConnectionString = connectionString;
		}

		/// <summary>
		/// Adds a flag for a user through the FlagMaster_User_Insert stored procedure; whatever
		/// that procedure does with team, department and hospital is decided in the database, not
		/// here.
		/// </summary>
		public void InsertUserSpecificFlag(string userID, string flagName, string flagValue1, string flagValue2, string flagValue3)
		{
			var db = new SqlDatabase(ConnectionString);

			var cmd = db.GetStoredProcCommand("FlagMaster_User_Insert");

			db.AddInParameter(cmd, "UserID", DbType.String, userID);
			db.AddInParameter(cmd, "Flag", DbType.String, flagName);
			db.AddInParameter(cmd, "Value1", DbType.String, flagValue1);
			db.AddInParameter(cmd, "Value2", DbType.String, flagValue2);
			db.AddInParameter(cmd, "Value3", DbType.String, flagValue3);

			db.ExecuteNonQuery(cmd);
		}

		/// <summary>
		/// Same five parameters as InsertUserSpecificFlag, passed to FlagMaster_User_Update
		/// instead.
		/// </summary>
		public void UpdateUserSpecificFlag(string userID, string flagName, string flagValue1, string flagValue2, string flagValue3)
		{
			var db = new SqlDatabase(ConnectionString);

			var cmd = db.GetStoredProcCommand("FlagMaster_User_Update");

			db.AddInParameter(cmd, "UserID", DbType.String, userID);
			db.AddInParameter(cmd, "Flag", DbType.String, flagName);
			db.AddInParameter(cmd, "Value1", DbType.String, flagValue1);
			db.AddInParameter(cmd, "Value2", DbType.String, flagValue2);
			db.AddInParameter(cmd, "Value3", DbType.String, flagValue3);

			db.ExecuteNonQuery(cmd);
		}

		/// <summary>
		/// Returns every flag row that applies to the user, both rows naming the user and rows
		/// inherited through '!ALL' or through the user's teams.
		/// </summary>
		public FlagDataSet.UserHDTFlagsDataTable GetAllHDTFlagsForUser(string userID)
		{
			var db = new SqlDatabase(ConnectionString);

			// A row matches when each of its four scope columns is either '!ALL' or a value
			// reached from the user's RHATeam teams. Hospital and department are each tested
			// against the whole set of the user's teams on their own, so a row with hospital H and
			// department D matches if any team has H and any team, not necessarily the same one,
			// has D. The ORDER BY keeps all rows of one flag together, sorted descending by user,
			// then team, department and hospital.
			var sql = @"
SELECT 
	Flag as FlagName,
	UserID,
	HospitalID,
	DepartmentID,
	Team as TeamID,
	Value_1,
	Value_2,
	Value_3,
	CreateDate,
	LastUpdate
FROM FlagMaster
WHERE 
	(
		(HospitalID in 
			(SELECT HospitalID FROM TeamMaster WHERE Team in (SELECT Team FROM RHATeam WHERE RHA_ID = @UserID)) 
			OR HospitalID = '!ALL')
		AND (DepartmentID in 
			(SELECT DepartmentID FROM TeamMaster WHERE Team in (SELECT Team FROM RHATeam WHERE RHA_ID = @UserID)) 
			OR DepartmentID = '!ALL')
		AND (Team in 
			(SELECT Team FROM RHATeam WHERE RHA_ID = @UserID)
			OR Team = '!ALL')
		AND 
			(UserID = @UserID or UserID = '!ALL')
	)
ORDER BY Flag,UserID DESC,Team DESC,DepartmentID DESC,HospitalID DESC";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "UserID", DbType.String, userID);

			var flags = new FlagDataSet();

			// The table name comes from the typed dataset, so the aliased columns (FlagName,
			// TeamID) are loaded into UserHDTFlags.
			db.LoadDataSet(cmd, flags, flags.UserHDTFlags.TableName);

			return flags.UserHDTFlags;
		}

		/// <summary>
		/// Same filter and ordering as GetAllHDTFlagsForUser, narrowed to one exact flag name;
		/// several rows can come back, one for each scope level that applies.
		/// </summary>
		public FlagDataSet.UserHDTFlagsDataTable RetrieveUserFlag(string userID, string flagName)
		{
			var db = new SqlDatabase(ConnectionString);

			var sql = @"
SELECT 
	Flag as FlagName,
	UserID,
	HospitalID,
	DepartmentID,
	Team as TeamID,
	Value_1,
	Value_2,
	Value_3,
	CreateDate,
	LastUpdate
FROM FlagMaster
WHERE 
	Flag = @FlagName
	AND(
		(HospitalID in 
			(SELECT HospitalID FROM TeamMaster WHERE Team in (SELECT Team FROM RHATeam WHERE RHA_ID = @UserID)) 
			OR HospitalID = '!ALL')
		AND (DepartmentID in 
			(SELECT DepartmentID FROM TeamMaster WHERE Team in (SELECT Team FROM RHATeam WHERE RHA_ID = @UserID)) 
			OR DepartmentID = '!ALL')
		AND (Team in 
			(SELECT Team FROM RHATeam WHERE RHA_ID = @UserID)
			OR Team = '!ALL')
		AND 
			(UserID = @UserID or UserID = '!ALL')
	)
ORDER BY Flag,UserID DESC,Team DESC,DepartmentID DESC,HospitalID DESC";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "FlagName", DbType.String, flagName);
			db.AddInParameter(cmd, "UserID", DbType.String, userID);

			var flags = new FlagDataSet();

			db.LoadDataSet(cmd, flags, flags.UserHDTFlags.TableName);

			return flags.UserHDTFlags;
		}

		/// <summary>
		/// Returns only rows whose UserID equals the given ID exactly, so '!ALL' rows and rows
		/// reached through teams are left out.
		/// </summary>
		public FlagDataSet.ApplicationFlagsDataTable GetFlagsAssignedDirectlyToUser(string userID)
		{
			var db = new SqlDatabase(ConnectionString);

			// The LEFT JOINs keep a flag row even when its scope value, such as '!ALL', has no
			// matching RHA, team, department or hospital row; the name columns are then null.
			var sql = @"
SELECT 
	F.Flag as FlagName,
	F.UserID,
	F.HospitalID,
	F.DepartmentID,
	F.Team as TeamID,
	F.Value_1,
	F.Value_2,
	F.Value_3,
	F.CreateDate,
	F.LastUpdate,
	U.LastName + ', ' + U.FirstName as UserName,
	T.Description as TeamName,
	D.DepartmentName as DepartmentName,
	H.HospitalName as HospitalName
FROM FlagMaster F
	LEFT JOIN RHA U
		ON F.UserID = U.RHA_ID
	LEFT JOIN TeamMaster T
		ON F.Team = T.Team
	LEFT JOIN DepartmentMaster D
		ON F.DepartmentID = D.DepartmentID
	LEFT JOIN HospitalMaster H
		ON F.HospitalID = H.HospitalID
WHERE 
	UserID = @UserID
ORDER BY Flag";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "UserID", DbType.String, userID);

			var flags = new FlagDataSet();

			db.LoadDataSet(cmd, flags, flags.ApplicationFlags.TableName);

			return flags.ApplicationFlags;
		}

		/// <summary>
		/// Rows whose Team column equals teamID exactly, with the same joins and column set as
		/// GetFlagsAssignedDirectlyToUser.
		/// </summary>
		public FlagDataSet.ApplicationFlagsDataTable GetFlagsAssignedDirectlyToTeam(string teamID)
		{
			var db = new SqlDatabase(ConnectionString);

			var sql = @"
SELECT 
	F.Flag as FlagName,
	F.UserID,
	F.HospitalID,
	F.DepartmentID,
	F.Team as TeamID,
	F.Value_1,
	F.Value_2,
	F.Value_3,
	F.CreateDate,
	F.LastUpdate,
	U.LastName + ', ' + U.FirstName as UserName,
	T.Description as TeamName,
	D.DepartmentName as DepartmentName,
	H.HospitalName as HospitalName
FROM FlagMaster F
	LEFT JOIN RHA U
		ON F.UserID = U.RHA_ID
	LEFT JOIN TeamMaster T
		ON F.Team = T.Team
	LEFT JOIN DepartmentMaster D
		ON F.DepartmentID = D.DepartmentID
	LEFT JOIN HospitalMaster H
		ON F.HospitalID = H.HospitalID
WHERE 
	F.Team = @TeamID
ORDER BY Flag";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "TeamID", DbType.String, teamID);

			var flags = new FlagDataSet();

			db.LoadDataSet(cmd, flags, flags.ApplicationFlags.TableName);

			return flags.ApplicationFlags;
		}

        public FlagDataSet.ApplicationFlagsDataTable GetFlagsByFlagName(string flagName)
        {
            var db = new SqlDatabase(ConnectionString);

            var sql = @"
SELECT 
	F.Flag as FlagName,
	F.UserID,
	F.HospitalID,
	F.DepartmentID,
	F.Team as TeamID,
	F.Value_1,
	F.Value_2,
	F.Value_3,
	F.CreateDate,
	F.LastUpdate,
	U.LastName + ', ' + U.FirstName as UserName,
	T.Description as TeamName,
	D.DepartmentName as DepartmentName,
	H.HospitalName as HospitalName
FROM FlagMaster F
	LEFT JOIN RHA U
		ON F.UserID = U.RHA_ID
	LEFT JOIN TeamMaster T
		ON F.Team = T.Team
	LEFT JOIN DepartmentMaster D
		ON F.DepartmentID = D.DepartmentID
	LEFT JOIN HospitalMaster H
		ON F.HospitalID = H.HospitalID
WHERE 
	Flag like @Flag
ORDER BY Flag";

            var cmd = db.GetSqlStringCommand(sql);

            // Wraps the name for a substring match: "Audit" becomes "%Audit%". Any % or _ inside
            // flagName keeps its LIKE meaning, and an empty name gives "%%", which matches every
            // non-null flag.
            db.AddInParameter(cmd, "Flag", DbType.String, string.Format("%{0}%", flagName));

            var flags = new FlagDataSet();

            db.LoadDataSet(cmd, flags, flags.ApplicationFlags.TableName);

            return flags.ApplicationFlags;
        }

		/// <summary>
		/// Every row of FlagMaster with joined names, sorted by flag; no filter is applied.
		/// </summary>
		public FlagDataSet.ApplicationFlagsDataTable GetAllFlags()
		{
			var db = new SqlDatabase(ConnectionString);

			var sql = @"
SELECT 
	F.Flag as FlagName,
	F.UserID,
	F.HospitalID,
	F.DepartmentID,
	F.Team as TeamID,
	F.Value_1,
	F.Value_2,
	F.Value_3,
	F.CreateDate,
	F.LastUpdate,
	U.LastName + ', ' + U.FirstName as UserName,
	T.Description as TeamName,
	D.DepartmentName as DepartmentName,
	H.HospitalName as HospitalName
FROM FlagMaster F
	LEFT JOIN RHA U
		ON F.UserID = U.RHA_ID
	LEFT JOIN TeamMaster T
		ON F.Team = T.Team
	LEFT JOIN DepartmentMaster D
		ON F.DepartmentID = D.DepartmentID
	LEFT JOIN HospitalMaster H
		ON F.HospitalID = H.HospitalID
ORDER BY Flag";

			var cmd = db.GetSqlStringCommand(sql);

			var flags = new FlagDataSet();

			db.LoadDataSet(cmd, flags, flags.ApplicationFlags.TableName);

			return flags.ApplicationFlags;
		}

		/// <summary>
		/// Writes all eight columns directly with an INSERT, unlike the five-argument public
		/// overload, which goes through a stored procedure. The scope values are stored exactly as
		/// given, so '!ALL' must be passed explicitly for a wildcard level.
		/// </summary>
		internal void InsertUserSpecificFlag(string userID, string teamID, string departmentID, string hospitalID, string flagName, string flagValue1, string flagValue2, string flagValue3)
		{
			var db = new SqlDatabase(ConnectionString);

			// CreateDate and LastUpdate both take the database server's current time, not the
			// caller's clock.
			var sql = @"
INSERT INTO [Voicert].[dbo].[FlagMaster]
           ([Flag]
           ,[HospitalID]
           ,[DepartmentID]
           ,[Team]
           ,[UserID]
           ,[Value_1]
           ,[Value_2]
           ,[Value_3]
           ,[CreateDate]
           ,[LastUpdate])
     VALUES
           (@Flag
           ,@HospitalID
           ,@DepartmentID
           ,@Team
           ,@UserID
           ,@Value_1
           ,@Value_2
           ,@Value_3
           ,getdate()
           ,getdate())";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "UserID", DbType.String, userID);
			db.AddInParameter(cmd, "HospitalID", DbType.String, hospitalID);
			db.AddInParameter(cmd, "DepartmentID", DbType.String, departmentID);
			db.AddInParameter(cmd, "Team", DbType.String, teamID);
			db.AddInParameter(cmd, "Flag", DbType.String, flagName);
			db.AddInParameter(cmd, "Value_1", DbType.String, flagValue1);
			db.AddInParameter(cmd, "Value_2", DbType.String, flagValue2);
			db.AddInParameter(cmd, "Value_3", DbType.String, flagValue3);
			
			db.ExecuteNonQuery(cmd);
		}

		/// <summary>
		/// All five columns must match exactly, so deleting a wildcard row means passing '!ALL' for
		/// those levels; if nothing matches, nothing is deleted and no error is raised.
		/// </summary>
		public void Delete(string flag, string userID, string teamID, string departmentID, string hospitalID)
		{
			var db = new SqlDatabase(ConnectionString);

			var sql = @"
DELETE FROM FlagMaster
WHERE Flag=@Flag and UserID=@UserID and Team=@TeamID and DepartmentID = @DepartmentID and HospitalID = @HospitalID";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "UserID", DbType.String, userID);
			db.AddInParameter(cmd, "Flag", DbType.String, flag);
			db.AddInParameter(cmd, "TeamID", DbType.String, teamID);
			db.AddInParameter(cmd, "DepartmentID", DbType.String, departmentID);
			db.AddInParameter(cmd, "HospitalID", DbType.String, hospitalID);

			db.ExecuteNonQuery(cmd);
		}

		/// <summary>
		/// Changes only the three values and LastUpdate of the row chosen by the same five-column
		/// match as Delete; the scope columns themselves cannot be changed here.
		/// </summary>
		public void Update(string flag, string userID, string teamID, string departmentID, string hospitalID, string value1, string value2, string value3)
		{
			var db = new SqlDatabase(ConnectionString);

			var sql = @"
UPDATE [VoiCert].[dbo].[FlagMaster]
   SET 
	[Value_1] = @Value_1,
	[Value_2] = @Value_2,
	[Value_3] = @Value_3,
	[LastUpdate] = getdate()
WHERE Flag=@Flag and UserID=@UserID and Team=@TeamID and DepartmentID = @DepartmentID and HospitalID = @HospitalID
";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "UserID", DbType.String, userID);
			db.AddInParameter(cmd, "HospitalID", DbType.String, hospitalID);
			db.AddInParameter(cmd, "DepartmentID", DbType.String, departmentID);
			db.AddInParameter(cmd, "TeamID", DbType.String, teamID);

			db.AddInParameter(cmd, "Flag", DbType.String, flag);
			db.AddInParameter(cmd, "Value_1", DbType.String, value1);
			db.AddInParameter(cmd, "Value_2", DbType.String, value2);
			db.AddInParameter(cmd, "Value_3", DbType.String, value3);

			db.ExecuteNonQuery(cmd);
		}

		/// <summary>
		/// Replaces all of toUserID's rows with copies of fromUserID's rows. The delete and the
		/// insert run as two separate commands. If both IDs are the same, the delete removes the
		/// rows first and the copy then finds none, so the user ends with no rows.
		/// </summary>
		public void CopyUserFlags(string fromUserID, string toUserID)
		{
			var db = new SqlDatabase(ConnectionString);

			// Clears the target first so the copy does not sit beside rows the target already had.
			var sql = @"DELETE FROM FlagMaster WHERE UserID = @ToUserID";

			var cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "ToUserID", DbType.String, toUserID);

			db.ExecuteNonQuery(cmd);

			// Copies the source rows' scope and values under the target ID; CreateDate is set to
			// now and LastUpdate is left null, so copied rows look newly created.
			sql = @"INSERT INTO [FlagMaster]
				   ([Flag]
				   ,[HospitalID]
				   ,[DepartmentID]
				   ,[Team]
				   ,[UserID]
				   ,[Value_1]
				   ,[Value_2]
				   ,[Value_3]
				   ,[CreateDate]
				   ,[LastUpdate])
			SELECT [Flag]
				   ,[HospitalID]
				   ,[DepartmentID]
				   ,[Team]
				   ,@ToUserID
				   ,[Value_1]
				   ,[Value_2]
				   ,[Value_3]
				   ,GETDATE()
				   ,null
			  FROM [FlagMaster] WHERE UserID = @FromUserID;";

			cmd = db.GetSqlStringCommand(sql);

			db.AddInParameter(cmd, "FromUserID", DbType.String, fromUserID);
			db.AddInParameter(cmd, "ToUserID", DbType.String, toUserID);

			db.ExecuteNonQuery(cmd);
		}

	}


}
