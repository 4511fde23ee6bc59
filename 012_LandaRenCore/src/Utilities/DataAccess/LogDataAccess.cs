/*
 * Writes audit and log-map records through stored procedures on a single connection string.
 * InsertAuditNote adds an action-log row over plain ADO.NET, while the log-map methods use
 * Enterprise Library's SqlDatabase. DropLogMapToken creates a section and returns its ID, and the
 * UpdateLogMapToken and CreateLogDetail overloads attach rows to a section. The overloads without
 * a section ID read SectionID, which DropLogMapToken does not set, so a caller must assign it
 * first.
 */
#region Usings
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
#endregion

namespace LandaRen.Core.Utilities.DataAccess
{
    public class LogDataAccess
    {
        /// <summary>
        /// Stays 0 until a caller assigns it; every overload that omits a section ID uses this
        /// value.
        /// </summary>
        protected long _sectionID = 0;

        public long SectionID
        {
            get { return _sectionID; }
            set { _sectionID = value; }
        }

        /// <summary>
        /// This is the connectionstring for the database on the CurrentServer
        /// that has the Webuser table.
        /// </summary>
        private string ConnectionString { get; set; }

        /// <summary>
        /// Kept private so that every instance is built with a connection string.
        /// </summary>
        private LogDataAccess() { }

        public LogDataAccess(string connectionString)
        {
            ConnectionString = connectionString;
        }

        /// <summary>
        /// Records an action with Result fixed to "Success" and TrackNo fixed to 0. The command is
        /// fully built before the connection opens, and the using block closes the connection even
        /// if execution throws.
        /// </summary>
        public void InsertAuditNote(string actionDescription, string rhaID, string accountNumber, string comments, string releasePoint)
        {
            SqlCommand cmd = new SqlCommand();

            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "AddActionLogEntry";

            cmd.Parameters.Add(new SqlParameter("@Action",  SqlDbType.VarChar, 30));
            cmd.Parameters.Add(new SqlParameter("@Result",  SqlDbType.VarChar, 50));
            cmd.Parameters.Add(new SqlParameter("@TaskName", SqlDbType.VarChar, 50));
            cmd.Parameters.Add(new SqlParameter("@AcctNo",  SqlDbType.VarChar, 10));
            cmd.Parameters.Add(new SqlParameter("@RHA_ID",  SqlDbType.VarChar, 10));
            cmd.Parameters.Add(new SqlParameter("@TrackNo", SqlDbType.Int));
            cmd.Parameters.Add(new SqlParameter("@LogText",  SqlDbType.VarChar, 381));

            cmd.Parameters["@Action"].Value = actionDescription;
            cmd.Parameters["@Result"].Value = "Success";
            cmd.Parameters["@TaskName"].Value = "TRACE Reports" ;	
            cmd.Parameters["@AcctNo"].Value = accountNumber;
            cmd.Parameters["@RHA_ID"].Value = rhaID;
            cmd.Parameters["@TrackNo"].Value = 0;
            cmd.Parameters["@LogText"].Value = comments;

            //Task name is not needed for Releases >= 7
            if ( Change.ToDouble(releasePoint) >= 7d ) 
            {
                // A release point of "7.2" converts to 7.2, so TaskName is removed; "6.5" keeps it
                // with the value "TRACE Reports".
                cmd.Parameters.RemoveAt("@TaskName");
            }

            //Open and execute the command:
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                cmd.Connection = conn;
                conn.Open();
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Creates a section for the originator and returns the SectionID column from the first row
        /// of the first result table; an empty result throws at that lookup.
        /// </summary>
        public long DropLogMapToken(string Originator)
        {
            SqlDatabase sqlDB = new SqlDatabase(ConnectionString);
            DbCommand cmd = sqlDB.GetStoredProcCommand("AdlLogMap_Create");
            sqlDB.AddInParameter(cmd, "Originator", DbType.AnsiString, Originator);

            DataSet ds = sqlDB.ExecuteDataSet(cmd);

            return ds.Tables[0].Rows[0]["SectionID"].ToString().ToInt();
        }

        /// <summary>
        /// The convenience overloads fill the special-info fields with empty strings, and those
        /// without a sectionID use the SectionID property.
        /// </summary>
        public void UpdateLogMapToken(long sectionID, int trackNo, string mapLabel, string rhaID)
        {
            UpdateLogMapToken(sectionID, trackNo, mapLabel, rhaID, "", "");
        }

        public void UpdateLogMapToken(int trackNo, string mapLabel, string rhaID)
        {
            UpdateLogMapToken(SectionID, trackNo, mapLabel, rhaID, "", "");
        }

        public void UpdateLogMapToken(int trackNo, string mapLabel, string rhaID, string specialInfoType, string specialInfo)
        {
            UpdateLogMapToken(SectionID, trackNo, mapLabel, rhaID, specialInfoType, specialInfo);
        }

        /// <summary>
        /// The returned data set is discarded; only the update's effect in the database matters.
        /// </summary>
        public void UpdateLogMapToken(long sectionID, int trackNo, string mapLabel, string rhaID, string specialInfoType, string specialInfo)
        {
            SqlDatabase sqlDB = new SqlDatabase(ConnectionString);
            DbCommand cmd = sqlDB.GetStoredProcCommand("AdlLogMap_Update");
            sqlDB.AddInParameter(cmd, "SectionID", DbType.Int64, sectionID);
            sqlDB.AddInParameter(cmd, "TrackNo", DbType.Int32, trackNo);
            sqlDB.AddInParameter(cmd, "Detail", DbType.AnsiString, mapLabel);
            sqlDB.AddInParameter(cmd, "RHA_ID", DbType.AnsiString, rhaID);
            sqlDB.AddInParameter(cmd, "SpecialInfoType", DbType.AnsiString, specialInfoType);
            sqlDB.AddInParameter(cmd, "SpecialInfo", DbType.AnsiString, specialInfo);

            sqlDB.ExecuteDataSet(cmd);
        }

        /// <summary>
        /// Swallows every exception, so a failed detail write never reaches the caller.
        /// </summary>
        public void CreateLogDetail(string detailText)
        {
            try
            {
                CreateLogDetail(SectionID, detailText);
            }
            catch { }
        }

        public void CreateLogDetail(long sectionID, string detailText)
        {
            SqlDatabase sqlDB = new SqlDatabase(ConnectionString);
            DbCommand cmd = sqlDB.GetStoredProcCommand("AdlLogDetail_Create");
            sqlDB.AddInParameter(cmd, "SectionID", DbType.Int64, sectionID);
            sqlDB.AddInParameter(cmd, "DetailText", DbType.AnsiString, detailText);

            sqlDB.ExecuteDataSet(cmd);
        }

        /// <summary>
        /// Maps null or empty to DBNull and trims any other value, so "  abc " becomes "abc".
        /// </summary>
        private static object DBSafe(string s)
        {
            if (string.IsNullOrEmpty(s))
                return DBNull.Value;
            else
                return s.Trim();
        }
    }
}
