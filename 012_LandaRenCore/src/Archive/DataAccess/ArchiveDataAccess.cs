/*
 * Wraps SQL Server stored procedures, plus one parameterised INSERT, through Enterprise Library's
 * SqlDatabase, with every method static and taking its connection string per call. Each method
 * builds a fresh SqlDatabase, creates a command, binds named parameters, executes it and returns,
 * so no state is shared and calls may come in any order. The profile methods let database
 * exceptions reach the caller. The three archive and unarchive methods catch every exception, log
 * it, and return null, false or nothing instead.
 */
#region Using Directives

using System;
using System.Data;
using System.Data.Common;
using System.Diagnostics;

using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

using LandaRen.Core.Exceptions;
using LandaRen.Core.Utilities;

#endregion

namespace LandaRen.Core.Archive.DataAccess
{
    /// <summary>
    /// Data layer access for Archival System database methods.
    /// </summary>
    public class ArchiveDataAccess
    {
        #region Public Methods

        /// <summary>
        /// Gets a table of all archive profiles.
        /// </summary>
        /// <returns>A table of all archive profiles.</returns>
        public static ArchiveDataSet.ArchiveProfilesDataTable GetAllProfiles(string connectionString)
        {
            // A new SqlDatabase is built on each call from the caller's connection string, so the
            // same class can serve different databases.
            var database = new SqlDatabase(connectionString);

            using (var dbCommand = database.GetStoredProcCommand("ArchiveProfiles_GetAllProfiles"))
            {
                var dataSet = new ArchiveDataSet();
                // Passing the typed table's name maps the procedure's first result set into
                // ArchiveProfiles, so the returned table keeps its typed row accessors while still
                // belonging to the data set made here.
                database.LoadDataSet(dbCommand, dataSet, dataSet.ArchiveProfiles.TableName);
                return dataSet.ArchiveProfiles;
            }
        }
        /// <summary>
        /// Gets an existing profile using a given TeamID.
        /// </summary>
        /// <param name="teamId">The TeamID of the profile.</param>
        /// <returns>A single DataRow of the profile, or null if one isn't found.</returns>
        public static ArchiveDataSet.ArchiveProfilesRow GetProfileForTeam(string teamId, string connectionString)
        {
            var database = new SqlDatabase(connectionString);

            using (var dbCommand = database.GetStoredProcCommand("ArchiveProfiles_GetProfileForTeam"))
            {
                database.AddInParameter(dbCommand, "TeamID", DbType.AnsiString, teamId);

                var dataSet = new ArchiveDataSet();
                database.LoadDataSet(dbCommand, dataSet, dataSet.ArchiveProfiles.TableName);

                // No match gives null rather than an exception, so callers must check for it.
                if (dataSet.ArchiveProfiles.Rows.Count == 0) return null;

                // If the procedure returns several rows for the team, only the first is returned.
                return dataSet.ArchiveProfiles[0];
            }
        }

        /// <summary>
        /// Inserts a new Profile into the database.
        /// </summary>
        public static void InsertNewProfile(string profileTeam, string rootDirectory, int ageThreshold, string updatedBy, string connectionString)
        {
            var database = new SqlDatabase(connectionString);

            using (var dbCommand = database.GetStoredProcCommand("ArchiveProfiles_InsertProfile"))
            {
                database.AddInParameter(dbCommand, "ProfileTeam", DbType.AnsiString, profileTeam);
                database.AddInParameter(dbCommand, "RootDirectory", DbType.AnsiString, rootDirectory);
                database.AddInParameter(dbCommand, "AgeThreshold", DbType.Int32, ageThreshold);
                database.AddInParameter(dbCommand, "UpdatedBy", DbType.AnsiString, updatedBy);

                // The affected-row count from ExecuteNonQuery is discarded, so nothing reports
                // whether a row was actually inserted.
                database.ExecuteNonQuery(dbCommand);
            }
        }

        /// <summary>
        /// Updates an existing Profile with new details.
        /// </summary>
        public static void UpdateProfile(int profileId, string profileTeam, string rootDirectory, int ageThreshold, string updatedBy, string connectionString)
        {
            var database = new SqlDatabase(connectionString);

            using (var dbCommand = database.GetStoredProcCommand("ArchiveProfiles_UpdateProfile"))
            {
                database.AddInParameter(dbCommand, "ProfileID", DbType.Int32, profileId);
                database.AddInParameter(dbCommand, "ProfileTeam", DbType.AnsiString, profileTeam);
                database.AddInParameter(dbCommand, "RootDirectory", DbType.AnsiString, rootDirectory);
                database.AddInParameter(dbCommand, "AgeThreshold", DbType.Int32, ageThreshold);
                database.AddInParameter(dbCommand, "UpdatedBy", DbType.AnsiString, updatedBy);

                // An unknown ProfileID raises no error here; the update simply affects nothing
                // that the caller can see.
                database.ExecuteNonQuery(dbCommand);
            }
        }

        /// <summary>
        /// Deletes a given Profile.
        /// </summary>
        public static void DeleteProfile(int profileId, string connectionString)
        {
            var database = new SqlDatabase(connectionString);

            using (var dbCommand = database.GetStoredProcCommand("ArchiveProfiles_DeleteProfile"))
            {
                database.AddInParameter(dbCommand, "ProfileID", DbType.Int32, profileId);

                // As with update, deleting a missing profile is silent because the row count is
                // ignored.
                database.ExecuteNonQuery(dbCommand);
            }
        }

        /// <summary>
        /// Determines if a given profile exists.
        /// </summary>
        public static bool ProfileExists(int profileId, string connectionString)
        {
            var database = new SqlDatabase(connectionString);

            using (var dbCommand = database.GetStoredProcCommand("ArchiveProfiles_ProfileExists"))
            {
                database.AddInParameter(dbCommand, "ProfileID", DbType.Int32, profileId);

                // ExecuteScalar returns the first column of the first row, which must unbox to
                // int; a null or non-int result throws, and that exception propagates. For example
                // 2 gives true and 0 gives false.
                return (((int)database.ExecuteScalar(dbCommand)) > 0);
            }
        }

        /// <summary>
        /// Determines if a given team's profile exists.
        /// </summary>
        public static bool ProfileExistsForTeam(string teamId, string connectionString)
        {
            var database = new SqlDatabase(connectionString);

            using (var dbCommand = database.GetStoredProcCommand("ArchiveProfiles_ProfileExistsForTeam"))
            {
                database.AddInParameter(dbCommand, "TeamID", DbType.AnsiString, teamId);

                // Same rule as ProfileExists: any positive integer count means the team has a
                // profile.
                return (((int)database.ExecuteScalar(dbCommand)) > 0);
            }
        }

		/// <summary>
		/// Get the archive data for the tracking number at the database.
		/// </summary>
		public static DataTable GetArchiveData(int trackingNumber, string connectionString)
		{
			// Any failure, including a procedure that returns no result set so that Tables[0]
			// throws, is logged and turned into a null return.
			try
			{
				var database = new SqlDatabase(connectionString);

				var dbCommand = database.GetStoredProcCommand("Archive_GetArchiveDate");
				database.AddInParameter(dbCommand, "TrackNo", DbType.Int32, trackingNumber);
				var datasSet = database.ExecuteDataSet(dbCommand);

				// Only the first result table is returned; any further result sets are dropped.
				return datasSet.Tables[0];
			}
			catch (Exception e)
			{
				// The whole exception's ToString text is logged alongside the tracking number so
				// failures can be traced to a record.
				Log.LogEvent("ArchiveDataAccess.GetArchiveData", $@"Tracking Number: {trackingNumber}; Error: {e}", "General", 1, 500, TraceEventType.Error);
				return null;
			}
		}
        
        /// <summary>
        /// Sets the archive date column for the tracking number at the archive's database.
        /// </summary>
        public static void SetArchiveDate(int trackingNumber, string archiveDateString, string databaseName, string connectionString)
        {
            try
            {
                var database = new SqlDatabase(connectionString);

                using (var dbCommand = database.GetStoredProcCommand("Archive_SetArchiveDate"))
                {
                    // The target database name goes to the procedure as a Unicode string
                    // parameter, unlike the ANSI parameters used elsewhere.
                    database.AddInParameter(dbCommand, "DataBase", DbType.String, databaseName);
                    database.AddInParameter(dbCommand, "TrackNo", DbType.Int32, trackingNumber);
                    // The date travels as text, so its format is chosen by the caller and is not
                    // checked here.
                    database.AddInParameter(dbCommand, "ArchiveDate", DbType.AnsiString, archiveDateString);

                    database.ExecuteNonQuery(dbCommand);
                }
            }
            catch (Exception e)
            {
                // The failure is logged and swallowed, so the caller gets no signal that the date
                // was not set.
                Log.LogEvent("ArchiveDataAccess.SetArchiveDate", $@"Tracking Number: {trackingNumber}; Error: {e.ExceptionAsText()}", "General", 1, 500, TraceEventType.Error);
            }
        }

        /// <summary>
        /// Inserts an Interproc command to unarchive a given tracking number.
        /// </summary>
        /// <returns>True if Interproc command was successfully inserted.</returns>
        public static bool InsertInterprocUnarchiveCommand(int trackingNumber, string sourceApp, string connectionString)
        {
            try
            {
                var database = new SqlDatabase(connectionString);
                // DestProc, Cmd, Received and Closed are fixed literals in the SQL text; only the
                // source application and tracking number are bound as parameters.
                const string commandString = "INSERT INTO Voicert.dbo.Interproc (SourceProc, DestProc, Cmd, Parm1, Received, Closed) VALUES (@SourceProc, 'Archive', 'Unarchive', @Parm1, 'N', 'N')";

                using (var dbCommand = database.GetSqlStringCommand(commandString))
                {
                    database.AddInParameter(dbCommand, "SourceProc", DbType.AnsiString, sourceApp);
                    // Parm1 is textual, so the tracking number is sent as its decimal string, for
                    // example 1234 becomes "1234".
                    database.AddInParameter(dbCommand, "Parm1", DbType.AnsiString, trackingNumber.ToString());

                    database.ExecuteNonQuery(dbCommand);
                }
                // True means only that the INSERT ran without throwing; the affected-row count is
                // not checked.
                return true;
            }
            catch (Exception e)
            {
                Log.LogEvent("ArchiveDataAccess.InsertInterprocUnarchiveCommand", $@"Tracking Number: {trackingNumber}; Error: {e.ExceptionAsText()}", "General", 1, 500, TraceEventType.Error);
                // Any exception, from connecting or from executing, yields false after it is
                // logged.
                return false;
            }
        }

        #endregion
    }
}
