/*
 * Wraps reads and writes of import profiles in SQL Server stored procedure calls through
 * Enterprise Library. Every method builds its own SqlDatabase from the connection string it is
 * given, so the calls share no state and need no particular order. Reads fill a fresh typed
 * ImportProfilesDataSet and return its ImportProfiles table or one row of it. Saves and existence
 * checks run their procedure directly.
 */
using System;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace LandaRen.Core.ImportProfiles.DataAccess
{
    public class ImportProfileDataAccess
    {
        public static ImportProfilesDataSet.ImportProfilesDataTable GetAllImportProfiles(string connectionString)
        {
            SqlDatabase db = new SqlDatabase(connectionString);
            using (DbCommand dbCommand = db.GetStoredProcCommand("ImportProfiles_GetAllProfiles"))
            {
                ImportProfilesDataSet ds = new ImportProfilesDataSet();
                // Loads the procedure's result set into the typed table by name, so callers get
                // the rows as ImportProfilesRow values.
                db.LoadDataSet(dbCommand, ds, ds.ImportProfiles.TableName);
                return ds.ImportProfiles;
            }
        }

        public static ImportProfilesDataSet.ImportProfilesRow GetImportProfileByID(Guid profileID, string connectionString)
        {
            SqlDatabase db = new SqlDatabase(connectionString);
            using (DbCommand dbCommand = db.GetStoredProcCommand("ImportProfiles_GetProfileByID"))
            {
                db.AddInParameter(dbCommand, "ProfileID", DbType.Guid, profileID);
                ImportProfilesDataSet ds = new ImportProfilesDataSet();
                db.LoadDataSet(dbCommand, ds, ds.ImportProfiles.TableName);

                // An unknown ID yields null rather than an exception, so callers must check for
                // it.
                if (ds.ImportProfiles.Rows.Count == 0)
                    return null;
                // Only the first row is returned if the procedure yields more than one.
                return ds.ImportProfiles[0];
            }
        }

        public static void SaveImportProfile(Guid profileID, string profileName, string profileDescription, string shareDirectory, 
            string metadataFileFilter, string connectionString)
        {
            SqlDatabase db = new SqlDatabase(connectionString);
            using (DbCommand dbCommand = db.GetStoredProcCommand("ImportProfiles_InsertOrUpdate"))
            {
                db.AddInParameter(dbCommand, "ProfileID", DbType.Guid, profileID);
                // The string values are sent as AnsiString, that is, as non-Unicode varchar
                // parameters.
                db.AddInParameter(dbCommand, "ProfileName", DbType.AnsiString, profileName);
                db.AddInParameter(dbCommand, "ProfileDescription", DbType.AnsiString, profileDescription);
                db.AddInParameter(dbCommand, "ShareDirectory", DbType.AnsiString, shareDirectory);
                db.AddInParameter(dbCommand, "MetadataFileFilter", DbType.AnsiString, metadataFileFilter);

                db.ExecuteNonQuery(dbCommand);
            }
        }

        public static bool ProfileExists(Guid profileID, string connectionString)
        {
            SqlDatabase db = new SqlDatabase(connectionString);
            using (DbCommand dbCommand = db.GetStoredProcCommand("ImportProfiles_ProfileExists"))
            {
                db.AddInParameter(dbCommand, "ProfileID", DbType.Guid, profileID);
                // The scalar result is read as an int. Any positive value, such as 1, gives true,
                // and 0 gives false.
                return ((int)db.ExecuteScalar(dbCommand)) > 0;
            }
        }

    }
}
