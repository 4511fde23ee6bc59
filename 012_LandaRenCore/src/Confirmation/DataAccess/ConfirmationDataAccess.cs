/*
 * Reads and writes team confirmation profiles through named SQL Server stored procedures using the
 * Enterprise Library data block. Each method builds its own SqlDatabase from the connection string
 * it is given. It then creates a stored-procedure command, which its using block disposes, and
 * binds parameters by name. Finally it fills a typed ConfirmationDataSet, reads a scalar or runs a
 * non-query. The class keeps no fields, so calls share no state and can be made in any order.
 */
using System;
using System.Data;
using System.Collections.Generic;

using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using System.Data.Common;

namespace LandaRen.Core.Confirmation.DataAccess
{
    public static class ConfirmationDataAccess
    {
        public static bool ConfirmationProfileExistsForTeam(string teamId, string connectionString)
        {
            Database database = new SqlDatabase(connectionString);
            using (DbCommand command = database.GetStoredProcCommand("Confirmation_ProfileExistsForTeam"))
            {
                database.AddInParameter(command, "TeamID", DbType.AnsiString, teamId);
                // The scalar is unboxed straight to int, so the procedure's first column must be
                // an int. A null or non-int result throws rather than yielding false.
                return ((int)database.ExecuteScalar(command) > 0);
            }
        }

        public static ConfirmationDataSet.ConfirmationProfilesRow GetConfirmationProfileForTeam(string teamId, string connectionString)
        {
            Database database = new SqlDatabase(connectionString);
            using (DbCommand command = database.GetStoredProcCommand("Confirmation_GetProfileForTeam"))
            {
                ConfirmationDataSet ds = new ConfirmationDataSet();
                database.AddInParameter(command, "TeamID", DbType.AnsiString, teamId);
                database.LoadDataSet(command, ds, ds.ConfirmationProfiles.TableName);
                // Row 0 is indexed without a check, so a team with no profile makes this throw.
                // Calling ConfirmationProfileExistsForTeam first avoids that. Any rows after the
                // first are ignored.
                return ds.ConfirmationProfiles[0];
            }
        }

        public static ConfirmationDataSet.ConfirmationProfilesDataTable GetAllConfirmationProfiles(string connectionString)
        {
            Database database = new SqlDatabase(connectionString);
            using (DbCommand command = database.GetStoredProcCommand("Confirmation_GetAllProfiles"))
            {
                ConfirmationDataSet ds = new ConfirmationDataSet();
                database.LoadDataSet(command, ds, ds.ConfirmationProfiles.TableName);
                // When the procedure returns no rows, the result is an empty table, not null.
                return ds.ConfirmationProfiles;
            }
        }

        public static void SaveConfirmationProfile(ConfirmationProfile profile, string connectionString)
        {
            Database database = new SqlDatabase(connectionString);
            using (DbCommand command = database.GetStoredProcCommand("Confirmation_SaveProfile"))
            {
                // Parameters are matched to the procedure by name rather than position, so each
                // name here must match the procedure's own parameter name exactly.
                database.AddInParameter(command, "ConfirmationProfileID", DbType.Int32, profile.ProfileID);
                database.AddInParameter(command, "ConfirmationProfileName", DbType.AnsiString, profile.ProfileName);
                database.AddInParameter(command, "TeamID", DbType.AnsiString, profile.TeamID);
                database.AddInParameter(command, "DateScheduledFieldID", DbType.Int32, profile.DateScheduledFieldID);
                database.AddInParameter(command, "IsActive", DbType.Boolean, profile.IsActive);
                database.ExecuteNonQuery(command);
            }
        }

        public static void DeleteConfirmationProfile(int profileId, string connectionString)
        {
            Database database = new SqlDatabase(connectionString);
            using (DbCommand command = database.GetStoredProcCommand("Confirmation_DeleteProfile"))
            {
                database.AddInParameter(command, "ConfirmationProfileID", DbType.Int32, profileId);
                database.ExecuteNonQuery(command);
            }
        }

        public static List<int> GetCustomFieldIDListForProfile(int profileId, string connectionString)
        {
            List<int> result = new List<int>();

            Database database = new SqlDatabase(connectionString);
            using (DbCommand command = database.GetStoredProcCommand("Confirmation_GetCustomFieldIDListForProfile"))
            {
                database.AddInParameter(command, "ConfirmationProfileID", DbType.Int32, profileId);
                // Only the first result table is read. An empty result gives an empty list. A NULL
                // CustomFieldID fails the int unbox and throws, leaving no partial list returned.
                DataSet ds = database.ExecuteDataSet(command);
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    result.Add((int)row["CustomFieldID"]);
                }
                return result;
            }
        }
    }
}
