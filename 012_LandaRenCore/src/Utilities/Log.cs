/*
 * Writes log entries through the Enterprise Library Logging block, and keeps obsolete WriteLog
 * methods that insert rows straight into one of two legacy databases. The static LogEvent
 * overloads build a LogEntry and pass it to Logger.Write, so where it lands depends on the logging
 * configuration. WriteLog picks a command builder from the connection string's initial catalog,
 * fills the prebuilt parameters, then opens, executes and closes the connection. Any other catalog
 * falls back to LogEvent. The instance connection string is used only by AddAuditEntry.
 */
using System;
using System.Data.SqlClient;
using LandaRen.Core.Utilities.DataAccess;
using System.Diagnostics;
using Microsoft.Practices.EnterpriseLibrary.Logging;

namespace LandaRen.Core.Utilities
{
    public class Log
    {
        public Log(string connectionString)
        {
            this.ConnectionString = connectionString;
        }

        private string ConnectionString { get; set; }

        public static void LogEvent(int trackingNumber, string methodName, string message, TraceEventType severity, string processName = null)
        {
            LogEntry logEntry = new LogEntry();

            // The tracking number is kept as text in Title, e.g. 42 becomes "42".
            logEntry.Title = trackingNumber.ToString();
            logEntry.Categories.Add("General");
            // The message comes first and the method name second, e.g. "Saved: Submit".
            logEntry.Message = string.Format("{0}: {1}", message, methodName);
            logEntry.Severity = severity;
            logEntry.Priority = 1;

            //Storing ProcessName so destination writers like Diagnostics can grab it
            if (!string.IsNullOrEmpty(processName))
                logEntry.ProcessName = processName + "|" + logEntry.ProcessName;

            Logger.Write(logEntry);
        }

        /// <summary>
        /// Unlike the tracking overload, this one sets EventId and lets the caller choose category
        /// and priority, but leaves Title unset.
        /// </summary>
        public static void LogEvent(string methodName, string eventMessage, string category = "General", int priority = 1, int eventId = 500, TraceEventType severity = TraceEventType.Information)
        {
            LogEntry logEntry = new LogEntry();
            logEntry.EventId = eventId;
            logEntry.Categories.Add(category);
            logEntry.Message = string.Format("{0}: {1}", eventMessage, methodName);
            logEntry.Severity = severity;
            logEntry.Priority = priority;
            Logger.Write(logEntry);
        }

        #region Legacy Voicert Log

        /// <summary>
        /// Log an action.
        /// </summary>
        /// <param name="rhaID"></param>
        /// <param name="serverID"></param>
        /// <param name="action"></param>
        /// <param name="result"></param>
        /// <param name="message"></param>
        /// <param name="connectionString"></param>
        [Obsolete]
        public static void WriteLog(string rhaID, string serverID, string action,
        				string result, string message, string connectionString)
        {
            SqlConnectionStringBuilder csb = new SqlConnectionStringBuilder(connectionString);
            SqlCommand cmd = null;

            // The catalog is compared in lower case, so "VctWeb" and "VCTWEB" both take the first
            // case.
            switch (csb.InitialCatalog.ToLower())
            {
                case "vctweb":
                    cmd = GetVCTWebCommand();
                    cmd.Connection = new SqlConnection(connectionString);
                    // The three texts are joined with " : ", e.g. "Save : OK : done".
                    cmd.Parameters["@Text"].Value = action + " : " + result + " : " + message;
                    cmd.Parameters["@RHA_ID"].Value = rhaID;
                    // serverID must not be null. A blank or whitespace-only value becomes -1, and
                    // anything else must parse as an integer or Convert.ToInt32 throws
                    // FormatException.
                    cmd.Parameters["@ServerID"].Value = serverID.Trim() == "" ? -1 : Convert.ToInt32(serverID); ;
                    break;
                case "voicert":
                    cmd = GetVoicertCommand();
                    cmd.Connection = new SqlConnection(connectionString);
                    cmd.Parameters["@Action"].Value = action;
                    cmd.Parameters["@Result"].Value = result;
                    cmd.Parameters["@RHA_ID"].Value = rhaID;
                    cmd.Parameters["@LogText"].Value = message;
                    break;
                default:
                    // No database write here: the same joined text goes through the logging block
                    // with the default category and event id.
                    LogEvent("WriteLog", action + " : " + result + " : " + message);
                    return;
            }

            // Both builders leave the connection unset and closed, so it is assigned above and
            // opened only here.
            cmd.Connection.Open();
			cmd.ExecuteNonQuery();
            if (cmd.Connection != null && cmd.Connection.State != System.Data.ConnectionState.Closed)
            {
                cmd.Connection.Close();
            }
        }

        [Obsolete]
        public void AddAuditEntry(string actionDescription, string rhaID, string accountNumber, string comments, string releasePoint)
        {
            // Uses the instance connection string, so this needs an object made with the
            // constructor.
            LogDataAccess logAccess = new LogDataAccess(this.ConnectionString);
            logAccess.InsertAuditNote(actionDescription, rhaID, accountNumber, comments, releasePoint);
        }

        /// <summary>
        /// Log an exception.
        /// </summary>
        /// <param name="RHA_ID"></param>
        /// <param name="ServerID"></param>
        /// <param name="Action"></param>
        /// <param name="ex"></param>
        /// <param name="ConnectionString"></param>
        [Obsolete]
        public static void WriteLog(string RHA_ID, string ServerID, string Action, Exception ex, string ConnectionString)
        {
            // Only ex.Message is stored, with "Error" passed as the result text.
            WriteLog(RHA_ID, ServerID, Action, "Error", ex.Message, ConnectionString);
        }

        [Obsolete]
        private static SqlCommand GetVoicertCommand()
        {
            // Builds the stored-procedure command for the "voicert" catalog. TrackNo and TaskName
            // are fixed here, and WriteLog fills the other four parameters.
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "AddActionLogEntry";
            cmd.CommandType = System.Data.CommandType.StoredProcedure;

            cmd.Parameters.Add(new SqlParameter("@Action", System.Data.SqlDbType.VarChar, 30));
            cmd.Parameters.Add(new SqlParameter("@Result", System.Data.SqlDbType.VarChar, 50));
            cmd.Parameters.Add(new SqlParameter("@TaskName", System.Data.SqlDbType.VarChar, 50));
            cmd.Parameters.Add(new SqlParameter("@RHA_ID", System.Data.SqlDbType.VarChar, 10));
            cmd.Parameters.Add(new SqlParameter("@TrackNo", System.Data.SqlDbType.Int));
            cmd.Parameters.Add(new SqlParameter("@LogText", System.Data.SqlDbType.VarChar, 381));

            cmd.Parameters["@TrackNo"].Value = -1;
            cmd.Parameters["@TaskName"].Value = "TRACEForms";
            return cmd;
        }

        [Obsolete]
        private static SqlCommand GetVCTWebCommand()
        {
            SqlCommand cmd = new SqlCommand();
            // A plain text insert, since CommandType stays at its Text default. Template and IP
            // are set to a single space below.
            cmd.CommandText = "INSERT INTO ActionLog (ActionText, RHA_ID, ActionDate, ServerID, IP, Template) VALUES (@Text,@RHA_ID,@ActionDate,@ServerID,@IP,@Template)";
            cmd.Parameters.Add(new SqlParameter("@Text", System.Data.SqlDbType.VarChar, 150));
            cmd.Parameters.Add(new SqlParameter("@RHA_ID", System.Data.SqlDbType.VarChar, 11));
            cmd.Parameters.Add(new SqlParameter("@ActionDate", System.Data.SqlDbType.DateTime));
            cmd.Parameters.Add(new SqlParameter("@ServerID", System.Data.SqlDbType.Int));
            cmd.Parameters.Add(new SqlParameter("@IP", System.Data.SqlDbType.VarChar, 16));
            cmd.Parameters.Add(new SqlParameter("@Template", System.Data.SqlDbType.VarChar, 50));
            // Local time when the command is built, which WriteLog does just before executing it.
            cmd.Parameters["@ActionDate"].Value = DateTime.Now;
            cmd.Parameters["@Template"].Value = " ";
            cmd.Parameters["@IP"].Value = " ";
            return cmd;
        }
        #endregion
    }
}
