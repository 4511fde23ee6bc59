/*
 * Reads and writes hospital master data through Enterprise Library SqlDatabase, building a new
 * SqlDatabase from ConnectionString in every method. Read methods fill typed HospitalDataSet
 * tables, or return single names through ExecuteScalar with DBNull mapped to null by GetDbSafe.
 * GetHospitalInfrastructure combines hospitals, their departments and active teams into one data
 * set. Update and Delete run several statements in one transaction, so HospitalMaster and the
 * tables that refer to its HospitalID change together. AddHospital and Update check for an
 * existing ID inside the SQL and report the outcome through an IsSuccess output parameter.
 */
using System;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace LandaRen.Core.Hospitals.DataAccess
{
    public class HospitalDataAccess
    {
        /// <summary>
        /// Every method builds its SqlDatabase from this value at call time, so changing it affects
        /// only later calls.
        /// </summary>
        public string ConnectionString { get; set; }

        public HospitalDataAccess(string connectionString)
        {
            this.ConnectionString = connectionString;
        }

        /// <summary>
        /// Fills the caller's DataSet under the untyped table name HospitalList. The ref parameter
        /// is never reassigned, so the caller's own object is the one filled.
        /// </summary>
        public void GetHospitalList(ref DataSet ds)
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            DbCommand dbCommand = db.GetSqlStringCommand("SELECT HospitalID, HospitalName FROM HospitalMaster ORDER BY HospitalName");
            db.LoadDataSet(dbCommand, ds, "HospitalList");
        }

        public HospitalDataSet.HospitalsDataTable GetHospitals()
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            DbCommand dbCommand = db.GetSqlStringCommand("SELECT HospitalID, HospitalName FROM HospitalMaster ORDER BY HospitalName");
            HospitalDataSet hospitalDataSet = new HospitalDataSet();
            db.LoadDataSet(dbCommand, hospitalDataSet, hospitalDataSet.Hospitals.TableName);
            return hospitalDataSet.Hospitals;
        }
        
        /// <summary>
        /// Same query and ordering as GetHospitals, except that the three HospitalIDs listed in the
        /// WHERE clause are left out.
        /// </summary>
        public HospitalDataSet.HospitalsDataTable GetCustomerHospitals()
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            DbCommand dbCommand = db.GetSqlStringCommand("SELECT HospitalID, HospitalName FROM HospitalMaster WHERE HospitalID NOT IN ('1234567', 'SC', 'MCO') ORDER BY HospitalName");
            HospitalDataSet hospitalDataSet = new HospitalDataSet();
            db.LoadDataSet(dbCommand, hospitalDataSet, hospitalDataSet.Hospitals.TableName);
            return hospitalDataSet.Hospitals;
        }

        /// <summary>
        /// Get the current department description 
        /// </summary>
        public string GetDepartmentDescription(string hospitalID, string departmentID)
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            DbCommand dbCommand = db.GetSqlStringCommand("SELECT DepartmentName FROM DepartmentMaster WHERE HospitalID = @HospitalID AND DepartmentID = @DepartmentID");
            // A null ID is sent as an empty string instead of DBNull, so a null argument looks up
            // an empty ID.
            db.AddInParameter(dbCommand, "HospitalID", DbType.String, hospitalID ?? string.Empty);
            db.AddInParameter(dbCommand, "DepartmentID", DbType.String, departmentID ?? string.Empty);
            // ExecuteScalar yields null when no row matches and DBNull when DepartmentName is
            // NULL. GetDbSafe turns the DBNull into null, so the caller gets null in both cases.
            return HospitalDataAccess.GetDbSafe(db.ExecuteScalar(dbCommand)) as string;
        }

        /// <summary>
        /// Get the current hospital description 
        /// </summary>
        public string GetHospitalDescription(string hospitalID)
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            DbCommand dbCommand = db.GetSqlStringCommand("SELECT HospitalName FROM HospitalMaster WHERE HospitalID = @HospitalID");
            db.AddInParameter(dbCommand, "HospitalID", DbType.String, hospitalID ?? string.Empty);
            return HospitalDataAccess.GetDbSafe(db.ExecuteScalar(dbCommand)) as string;
        }

        /// <summary>
        /// Get the current team description 
        /// </summary>
        public string GetTeamDescription(string team)
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            DbCommand dbCommand = db.GetSqlStringCommand("SELECT Description FROM TeamMaster WHERE Team = @Team");
            db.AddInParameter(dbCommand, "Team", DbType.String, team ?? string.Empty);
            return HospitalDataAccess.GetDbSafe(db.ExecuteScalar(dbCommand)) as string;
        }

        public HospitalDataSet GetHospitalInfrastructure()
        {
            HospitalDataSet ds = new HospitalDataSet();
            SqlDatabase db = new SqlDatabase(ConnectionString);
            DbCommand dbCommand = db.GetSqlStringCommand("SELECT HospitalID, HospitalName FROM HospitalMaster");
            db.LoadDataSet(dbCommand, ds, ds.Hospitals.TableName);

            // Departments are fetched with one query per hospital into a scratch data set and
            // merged into ds.Departments. With three hospitals this method runs five queries: one
            // for hospitals, three for departments and one for teams.
            foreach (HospitalDataSet.HospitalsRow row in ds.Hospitals)
            {
                //Get the departments for this hospital
                HospitalDataSet ds2 = new HospitalDataSet();
                DbCommand dbCommandDepts = db.GetSqlStringCommand("SELECT HospitalID, DepartmentID, DepartmentName FROM DepartmentMaster WHERE HospitalID=@HospitalID");
                db.AddInParameter(dbCommandDepts, "HospitalID", DbType.String, row.HospitalID);
                db.LoadDataSet(dbCommandDepts, ds2, ds2.Departments.TableName);

                ds.Departments.Merge(ds2.Departments, false);
            }

            //Now go get the teams
            DbCommand dbCommandTeam = db.GetSqlStringCommand("SELECT Team, HospitalID, DepartmentID, Description FROM TeamMaster WHERE Active='Y' AND SUBSTRING(RTRIM(LTRIM([Description])), 1, 1) <> '~'");
            db.LoadDataSet(dbCommandTeam, ds, ds.Teams.TableName);
            return ds;
        }

        /// <summary>
        /// Update the current hospital id and description
        /// </summary>
        public bool Update(string hospitalID, string updateHospitalID, string updateHospitalName)
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            using (DbConnection conn = db.CreateConnection())
            {
                conn.Open();
                // Every statement below is executed with tx, so the HospitalMaster change and the
                // three reference updates commit or roll back as one unit.
                DbTransaction tx = conn.BeginTransaction();
                try
                {
                    // @MyCount counts existing rows that already hold the new ID, and it is forced
                    // to 0 when the ID is unchanged, so a name-only edit still runs. Example:
                    // renaming A to B while B exists gives @MyCount 1, no UPDATE, and @IsSuccess
                    // 0.
                    DbCommand dbCommand = db.GetSqlStringCommand(@"
DECLARE @MyCount smallint

SET @IsSuccess = 0

IF @HospitalID <> @NewHospitalID
BEGIN
	SET @MyCount = (SELECT COUNT(*) FROM HospitalMaster where HospitalID = @NewHospitalID)
END

IF @HospitalID = @NewHospitalID
	SET @MyCount = 0

IF @MyCount = 0
BEGIN
UPDATE [Voicert].[dbo].[HospitalMaster]
   SET [HospitalID] = @NewHospitalID
      ,[HospitalName] = @NewHospitalName
 WHERE HospitalID = @HospitalID
	SET @IsSuccess = 1
END
");
                    db.AddInParameter(dbCommand, "HospitalID", DbType.String, hospitalID);
                    db.AddInParameter(dbCommand, "NewHospitalID", DbType.String, updateHospitalID);
                    db.AddInParameter(dbCommand, "NewHospitalName", DbType.String, updateHospitalName);
                    // The script sets this bit to 0 first and to 1 only after its UPDATE, so a
                    // value is always present to read back.
                    db.AddOutParameter(dbCommand, "IsSuccess", DbType.Boolean, 1);

                    db.ExecuteNonQuery(dbCommand, tx);

                    // A taken ID means nothing was written, so the commit only ends an empty
                    // transaction, and the method returns before the referencing tables are
                    // touched.
                    if ((bool)db.GetParameterValue(dbCommand, "IsSuccess") == false)
                    {
                        tx.Commit();
                        return false;
                    }

                    // The new ID replaces the old one in TeamMaster, DepartmentMaster and
                    // FlagMaster, and LastUpdate is stamped on each.
                    DbCommand dbCommandTeams = db.GetSqlStringCommand(@"
UPDATE TeamMaster
	SET HospitalID = @NewHospitalID,
	LastUpdate = getdate()
WHERE HospitalID = @HospitalID 
");
                    db.AddInParameter(dbCommandTeams, "HospitalID", DbType.String, hospitalID);
                    db.AddInParameter(dbCommandTeams, "NewHospitalID", DbType.String, updateHospitalID);
                    db.ExecuteNonQuery(dbCommandTeams, tx);

                    DbCommand dbCommandDepartment = db.GetSqlStringCommand(@"
UPDATE DepartmentMaster
	SET HospitalID = @NewHospitalID,
	LastUpdate = getdate()
WHERE HospitalID = @HospitalID 
");
                    db.AddInParameter(dbCommandDepartment, "HospitalID", DbType.String, hospitalID);
                    db.AddInParameter(dbCommandDepartment, "NewHospitalID", DbType.String, updateHospitalID);
                    db.ExecuteNonQuery(dbCommandDepartment, tx);

                    DbCommand dbCommandFlag = db.GetSqlStringCommand(@"
UPDATE FlagMaster
	SET HospitalID = @NewHospitalID,
	LastUpdate = getdate()
WHERE HospitalID = @HospitalID 
");
                    db.AddInParameter(dbCommandFlag, "HospitalID", DbType.String, hospitalID);
                    db.AddInParameter(dbCommandFlag, "NewHospitalID", DbType.String, updateHospitalID);
                    db.ExecuteNonQuery(dbCommandFlag, tx);
                    
                    // This point is reached only after all four statements succeed. A false return
                    // covers both a taken ID and any exception, since the catch rolls back and
                    // returns false.
                    tx.Commit();
                    return true;
                }
                catch (Exception ex)
                {
                    tx.Rollback();
                    return false;
                }
            }
        }

        /// <summary>
        /// Removes the hospital from the current location
        /// </summary>
        public void Delete(string hospitalID)
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            using (DbConnection conn = db.CreateConnection())
            {
                conn.Open();
                DbTransaction tx = conn.BeginTransaction();
                try
                {
                    // The hospital row is removed first, and teams that referred to it then have
                    // HospitalID set to NULL rather than being deleted. DepartmentMaster and
                    // FlagMaster are left unchanged here.
                    DbCommand dbCommand = db.GetSqlStringCommand("DELETE FROM HospitalMaster WHERE HospitalID = @HospitalID");
                    db.AddInParameter(dbCommand, "HospitalID", DbType.String, hospitalID);
                    db.ExecuteNonQuery(dbCommand, tx);

                    DbCommand dbCommandTeams = db.GetSqlStringCommand(@"
UPDATE TeamMaster
	SET HospitalID = null,
	LastUpdate = getdate()
WHERE HospitalID = @HospitalID");
                    db.AddInParameter(dbCommandTeams, "HospitalID", DbType.String, hospitalID);
                    db.ExecuteNonQuery(dbCommandTeams, tx);
                    tx.Commit();
                }
                catch (Exception ex)
                {
                    // The error is rolled back and rethrown, so the caller learns that the delete
                    // failed.
                    tx.Rollback();
                    throw;
                }
            }
        }

        /// <summary>
        /// Adds a new hospital to the hospital table.  Not the team table.
        /// </summary>
        public bool AddHospital(string hospitalID, string hospitalName)
        {
            SqlDatabase db = new SqlDatabase(ConnectionString);
            
            // The COUNT check and the INSERT run as one batch without a transaction. If hospitalID
            // already exists, @MyCount is 1, nothing is inserted and the method returns false.
            DbCommand dbCommand = db.GetSqlStringCommand(@"
DECLARE @MyCount smallint

SET @IsSuccess = 0
SET @MyCount = (SELECT COUNT(*) FROM HospitalMaster where HospitalID = @HospitalID)

IF @MyCount = 0
BEGIN
	SET @IsSuccess = 1
	INSERT INTO [Voicert].[dbo].[HospitalMaster]
           ([HospitalID]
           ,[HospitalName])
     VALUES
           (@HospitalID
           ,@HospitalName)
END");
            db.AddInParameter(dbCommand, "HospitalID", DbType.String, hospitalID);
            db.AddInParameter(dbCommand, "HospitalName", DbType.String, hospitalName);
            db.AddOutParameter(dbCommand, "IsSuccess", DbType.Boolean, 1);
            db.ExecuteNonQuery(dbCommand);
            // The cast to bool relies on the script assigning IsSuccess at its start, before
            // either branch.
            return (bool)db.GetParameterValue(dbCommand, "IsSuccess");
        }

        /// <summary>
        /// Turns DBNull into null and returns every other value unchanged, including a null that
        /// ExecuteScalar returns for no rows.
        /// </summary>
        public static object GetDbSafe(object o)
        {
            if (o == DBNull.Value)
                return null;

            return o;
        }

        /// <summary>
        /// Returns defaultValue only for DBNull. Any other value is unboxed as a DateTime, so a
        /// null or non-date object throws.
        /// </summary>
        public static DateTime GetDbSafe(object o, DateTime defaultValue)
        {
            if (o == DBNull.Value)
                return defaultValue;

            return (DateTime)o;
        }

        /// <summary>
        /// A null object passes the DBNull test and casts to a null string, so null, not
        /// defaultValue, comes back for it.
        /// </summary>
        public static string GetDbSafe(object o, string defaultValue)
        {
            if (o == DBNull.Value)
                return defaultValue;

            return (string)o;
        }

        /// <summary>
        /// Works in the direction opposite to GetDbSafe, preparing a value for a parameter. A
        /// string of only spaces is not empty, so "   " becomes "" rather than DBNull.
        /// </summary>
        public static object DBSafe(string s)
        {
            if (String.IsNullOrEmpty(s))
                return DBNull.Value;

            return s.Trim();
        }

        /// <summary>
        /// A whitespace character such as a space or tab maps to DBNull, and any other character is
        /// returned boxed.
        /// </summary>
        public static object DBSafe(char c)
        {
            if (c.ToString().Trim() == string.Empty)
                return DBNull.Value;

            return c;
        }
    }
}
