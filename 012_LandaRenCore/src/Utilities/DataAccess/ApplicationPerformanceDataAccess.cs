/*
 * Records timed application events and reads back a user's completed ones, all through stored
 * procedures on the stored connection string. InsertApplicationPerformanceEvent opens an event and
 * returns a numeric ID from the procedure's scalar result. The event is later closed either by
 * that ID or by the same event name, user and tracking number. Completed events are loaded into
 * the typed EventLog table of ApplicationPerformanceDataSet.
 */
using System;
using System.Data;
using Microsoft.Practices.EnterpriseLibrary.Data;

using LandaRen.Core.Utilities.DataAccess;

namespace LandaRen.Core.Utilities.DataAccess
{
    public class ApplicationPerformanceDataAccess
    {
        public string ConnectionString { get; set; }

        public ApplicationPerformanceDataAccess(string connectionString)
        {
            this.ConnectionString = connectionString;
        }

        public Int32 InsertApplicationPerformanceEvent(string eventName, string userID, Int32 trackingNumber)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(this.ConnectionString);
            System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("EventLog_Insert");

            // AnsiString sends the text as varchar rather than nvarchar.
            db.AddInParameter(dbCommand, "EventName", DbType.AnsiString, eventName);
            db.AddInParameter(dbCommand, "TrackNo", DbType.Int32, trackingNumber);
            db.AddInParameter(dbCommand, "userID", DbType.AnsiString, userID);

            // Convert.ToInt32 gives 0 when the procedure returns no row, and throws
            // InvalidCastException on a DBNull result.
            return Convert.ToInt32(db.ExecuteScalar(dbCommand));
        }

        public void UpdateApplicationPerformanceEventEndTimeByID(int eventLogID)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(this.ConnectionString);
            System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("EventLog_UpdateEndTimeByID");

            db.AddInParameter(dbCommand, "EventLogID", System.Data.DbType.Int32, eventLogID);

            db.ExecuteNonQuery(dbCommand);
        }

        /// <summary>
        /// Finds the event to close by its three identifying values instead of the ID, for callers
        /// that did not keep the returned ID.
        /// </summary>
        public void UpdateApplicationPerformanceEventEndTime(string eventName, string userID, int trackingNumber)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(this.ConnectionString);
            System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("EventLog_UpdateEndTime");

            db.AddInParameter(dbCommand, "EventName", DbType.AnsiString, eventName);
            db.AddInParameter(dbCommand, "UserID", DbType.AnsiString, userID);
            db.AddInParameter(dbCommand, "TrackNo", DbType.Int32, trackingNumber);

            db.ExecuteNonQuery(dbCommand);
        }

        public ApplicationPerformanceDataSet.EventLogDataTable GetApplicationPerformanceHistoryForUser(string userID)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(this.ConnectionString);
            System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("EventLog_GetCompletedEventsByUserID");

            db.AddInParameter(dbCommand, "UserID", DbType.AnsiString, userID);

            ApplicationPerformanceDataSet dataSet = new ApplicationPerformanceDataSet();
            // Filling the table by EventLog.TableName puts the rows into the typed table that is
            // returned.
            db.LoadDataSet(dbCommand, dataSet, dataSet.EventLog.TableName);

            return dataSet.EventLog;
        }

    }
}
