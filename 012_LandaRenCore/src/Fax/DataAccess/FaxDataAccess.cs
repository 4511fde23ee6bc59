/*
 * Wraps Enterprise Library SqlDatabase calls, mostly to stored procedures and a few inline SQL
 * statements, for fax records: interface settings and INI values, forwarding and submitting faxes,
 * reading fax and transaction details, status updates, interproc records, inbound and failed fax
 * lists, and magic fax numbers. Static methods take the connection string on each call; instance
 * methods use the one given to the constructor. Every method builds its own SqlDatabase and
 * commands and runs them at once, so the connection string is the only shared state. The
 * forwarding methods get a new tracking number for each destination from
 * Transaction.GetTrackingNumber before writing that destination's record.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Diagnostics;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using LandaRen.Core.Exceptions;
using LandaRen.Core.Faxes;
using LandaRen.Core.FaxUtilities;
using LandaRen.Core.Utilities;
using Transaction = LandaRen.Core.Transactions.Transaction;

namespace LandaRen.Core.Fax.DataAccess
{
    /// <summary>
    /// An instance holds only its connection string. Methods keep nothing between calls, so they
    /// can be called in any order. The static members do the same kind of work for callers that
    /// have a connection string but no instance.
    /// </summary>
    public class FaxDataAccess
    {
        /// <summary>
        /// Read by every instance method, and passed on to Transaction.GetTrackingNumber by the
        /// forwarding methods. Changing it after construction sends all later calls to the new
        /// database.
        /// </summary>
        public string ConnectionString { get;set; }

        public FaxDataAccess(string connectionString)
        {
            ConnectionString = connectionString;
        }

        /// <summary>
        /// Runs INIValue_GetValueOnly with the file, application and name as ANSI parameters and
        /// casts the scalar to string. If the procedure returns no rows, ExecuteScalar gives null
        /// and null is returned. A DBNull value fails the cast and falls into the catch.
        /// </summary>
        public static string GetIniValuesSetting(string settingFileName, string settingApplication, string settingName, string connectionString)
        {
            try
            {
                var db = new SqlDatabase(connectionString);
                using (var command = db.GetStoredProcCommand("INIValue_GetValueOnly"))
                {
                    db.AddInParameter(command, "FileName", DbType.AnsiString, settingFileName);
                    db.AddInParameter(command, "Application", DbType.AnsiString, settingApplication);
                    db.AddInParameter(command, "Name", DbType.AnsiString, settingName);

                    return (string)db.ExecuteScalar(command);
                }
            }
            catch (Exception)
            {
                // Every exception, including connection failures and cast errors, becomes
                // String.Empty. Callers cannot tell a missing setting from a database failure.
                return String.Empty;
            }
            
        }

        /// <summary>
        /// Get all the settings for the given fax interface
        /// </summary>
        /// <param name="faxInterfaceId">The fax interface Id</param>
        /// <param name="connectionString">The DB connection string</param>
        /// <returns>The settings</returns>
        public static FaxDataSet.FaxInterfaceSettingsDataTable GetAllSettingForFaxInterface(int faxInterfaceId, string connectionString)
        {
            var db = new SqlDatabase(connectionString);
            using (var command = db.GetStoredProcCommand("FaxInterfaceSettings_GetAllSettingsForInterface"))
            {
                var ds = new FaxDataSet();
                db.AddInParameter(command, "InterfaceID", DbType.Int32, faxInterfaceId);
                // LoadDataSet fills the typed FaxInterfaceSettings table by its table name, so the
                // procedure's columns must fit that schema. An interface with no settings returns
                // an empty table, not null.
                db.LoadDataSet(command, ds, ds.FaxInterfaceSettings.TableName);

                return ds.FaxInterfaceSettings;
            }
        }

        /// <summary>
        /// Gets all information about a fax interface setting
        /// </summary>
        /// <param name="settingId">The Setting Id</param>
        /// <param name="connectionString">The DB connection string</param>
        /// <returns></returns>
        public static FaxDataSet.FaxInterfaceSettingsRow GetFaxInterfaceSetting(Guid settingId, string connectionString)
        {
            var db = new SqlDatabase(connectionString);
            using (var command = db.GetStoredProcCommand("FaxInterfaceSettings_GetSetting"))
            {
                var ds = new FaxDataSet();
                db.AddInParameter(command, "SettingID", DbType.Guid, settingId);
                db.LoadDataSet(command, ds, ds.FaxInterfaceSettings.TableName);
                // No matching row returns null. If several rows come back, only the first is used.
                if (ds.FaxInterfaceSettings.Rows.Count > 0)
                {
                    return ds.FaxInterfaceSettings[0];
                }
                return null;
            }        
        }

        /// <summary>
        /// Saves a fax interface setting
        /// </summary>
        /// <param name="interfaceSetting">The setting object</param>
        /// <param name="connectionString">The DB connection string</param>
        public static void SaveFaxInterfaceSetting(FaxInterfaceSetting interfaceSetting, string connectionString)
        {
            var db = new SqlDatabase(connectionString);
            // All four fields of the setting are sent as they are. This method does not look for
            // an existing row; FaxInterfaceSettingExists does that check separately by SettingID.
            using (var command = db.GetStoredProcCommand("FaxInterfaceSettings_SaveSetting"))
            {
                db.AddInParameter(command, "SettingID", DbType.Guid, interfaceSetting.SettingID);
                db.AddInParameter(command, "InterfaceID", DbType.Int32, interfaceSetting.InterfaceID);
                db.AddInParameter(command, "SettingName", DbType.AnsiString, interfaceSetting.SettingName);
                db.AddInParameter(command, "SettingValue", DbType.AnsiString, interfaceSetting.SettingValue);
                db.ExecuteNonQuery(command);
            }
        }

        /// <summary>
        /// Checks to see if the given fax interface setting already exists
        /// </summary>
        /// <param name="settingId">The setting's GUID</param>
        /// <param name="connectionString">The DB connection string</param>
        /// <returns>True if the setting has been found</returns>
        public static bool FaxInterfaceSettingExists(Guid settingId, string connectionString)
        {
            var db = new SqlDatabase(connectionString);
            using (var command = db.GetStoredProcCommand("FaxInterfaceSettings_SettingExists"))
            {
                db.AddInParameter(command, "SettingID", DbType.Guid, settingId);
                // The scalar is unboxed straight to int, so the procedure must return an integer.
                // A null or DBNull result throws instead of meaning false. Any count of 1 or more
                // means the setting exists.
                var exists = (int)db.ExecuteScalar(command);
                return exists > 0;
            }
        }


        #region FAXCERT related methods

        //SpeedDials
        public FaxDataSet.SpeedDialsDataTable GetSpeedDials()
        {
            var db = new SqlDatabase(ConnectionString);
            // Takes no parameters. The whole result of FC_GetSpeedDials is loaded into a new typed
            // data set, and only its SpeedDials table is returned.
            var command = db.GetStoredProcCommand("FC_GetSpeedDials");
            var ds = new FaxDataSet();

            db.LoadDataSet(command, ds, ds.SpeedDials.TableName);

            return ds.SpeedDials;
        }

        //QueueFax
        public Dictionary<string,int> QueueFax(int trackingNumber, Collection<string> numbers, string source, string userID, string pageCount, FaxCoverSheet coverSheet)
        {
            // Maps each destination number to the new tracking number created for it. For example,
            // numbers "5551000" and "5552000" with new numbers 1001 and 1002 give {"5551000":
            // 1001, "5552000": 1002}.
            var values = new Dictionary<string,int>();
            var db = new SqlDatabase(ConnectionString);

            // Each number goes through every step (new tracking number, forward record, audit row)
            // before the next one starts. An exception ends the loop. Records already written for
            // earlier numbers stay in place, and the dictionary is never returned.
            foreach (var number in numbers)
            {
                // GetTrackingNumber returns -1 on failure, which is turned into an exception here
                // before anything is written for this number.
                int newTrackingNumber = Transaction.GetTrackingNumber(userID, ConnectionString);
                if (newTrackingNumber == -1)
                {
                    throw new Exception("Could not get a new tracking number!");
                }
                // Add throws ArgumentException when numbers holds the same value twice. That
                // happens after the second tracking number has been fetched but before its forward
                // is sent.
                values.Add(number, newTrackingNumber);

               

                var command = db.GetStoredProcCommand("FC_ForwardFax");

                db.AddInParameter(command, "SourceProc", DbType.String, source);
                db.AddInParameter(command, "SourceUser", DbType.String, userID);
                db.AddInParameter(command, "OldTrackNo", DbType.Int32, trackingNumber);
                db.AddInParameter(command, "NewTrackNo", DbType.Int32, newTrackingNumber);
                // The user ID and the number are joined with '#'. For example, user "U7" and
                // number "5551234" give "U7#5551234".
                db.AddInParameter(command, "DialString", DbType.String, String.Format("{0}#{1}", userID, number));
                db.AddInParameter(command, "PageString", DbType.String, pageCount);
                // coverSheet is read here without a null check, so this method needs a non-null
                // cover sheet. SubmitFax is the variant that accepts null.
                db.AddInParameter(command, "CoverSheetTo", DbType.String, coverSheet.FaxDestination);
                db.AddInParameter(command, "CoverSheetFrom", DbType.String, coverSheet.FaxSender);
                db.AddInParameter(command, "CoverSheetSubject", DbType.String, coverSheet.Subject);
                db.AddInParameter(command, "CoverSheetCompany", DbType.String, coverSheet.Company);
                // DateTime.Now is read again for every number, so the numbers in one call can
                // carry slightly different cover sheet dates.
                db.AddInParameter(command, "CoverSheetDate", DbType.String, DateTime.Now);
                db.AddInParameter(command, "CoverSheetNote", DbType.String, coverSheet.Notes);
                db.ExecuteNonQuery(command);

                DbCommand auditCommand = db.GetStoredProcCommand("Auditing_Insert");
                db.AddInParameter(auditCommand, "AuditEvent", DbType.Int16, (int)AuditEvents.TP_Queued);
                db.AddInParameter(auditCommand, "IsChangingData", DbType.Boolean, false);
                db.AddInParameter(auditCommand, "UserID", DbType.AnsiString, userID);
                // The audit row is filed under the original tracking number. The new number
                // appears only inside the XML text, so every forward of one fax is logged against
                // the source transaction.
                db.AddInParameter(auditCommand, "TrackingNumber", DbType.Int32, trackingNumber);
                // Example: old 500, new 1001 and number 5551234 give a Fax element reading "Old
                // TrackNo: 500 - New TrackNo: 1001 - Destination: 5551234".
                db.AddInParameter(auditCommand, "AuditChanges", DbType.Xml,
                                  String.Format(
                                      "<Changes><Change group=\"Transaction\"><Fax>Old TrackNo: {0} - New TrackNo: {1} - Destination: {2}</Fax></Change><Notes>Forwarded fax</Notes></Changes>",
                                      trackingNumber, newTrackingNumber, number));
                db.ExecuteNonQuery(auditCommand);
            }

            return values;
        }

        /// <summary>
        /// Same per-number flow as QueueFax, but through Fax_SubmitFax. It accepts a null cover
        /// sheet, sends an explicit IsCoversheet flag and a command string that defaults to
        /// FC-FORWARD, and writes no audit row. It returns the same number-to-tracking-number map,
        /// and a duplicate number throws from Dictionary.Add.
        /// </summary>
        public Dictionary<string, int> SubmitFax(int trackingNumber, Collection<string> numbers, string source, string userID, string pageCount, FaxCoverSheet coverSheet, string faxCommand="FC-FORWARD")
        {
            var valuesReturn = new Dictionary<string, int>();
            var isCoversheet = false;

            // The cover sheet flag is true only for a non-null sheet with IsCoversheetSelected
            // set. A null sheet sends null cover sheet fields for every number.
            if (coverSheet != null)
            {
                if (coverSheet.IsCoversheetSelected)
                {
                    isCoversheet = true;
                }
            }

            var db = new SqlDatabase(ConnectionString);

            foreach (var number in numbers)
            {
                var newTrackingNumber = Transaction.GetTrackingNumber(userID, ConnectionString);
                if (newTrackingNumber == -1)
                {
                    throw new Exception("Could not get a new tracking number!");
                }
                valuesReturn.Add(number, newTrackingNumber);

                DbCommand command = db.GetStoredProcCommand("Fax_SubmitFax");

                db.AddInParameter(command, "SourceProc", DbType.String, source);
                db.AddInParameter(command, "SourceUser", DbType.String, userID);
                db.AddInParameter(command, "OldTrackNo", DbType.Int32, trackingNumber);
                db.AddInParameter(command, "NewTrackNo", DbType.Int32, newTrackingNumber);
                db.AddInParameter(command, "DialString", DbType.String, String.Format("{0}#{1}", userID, number));
                db.AddInParameter(command, "PageString", DbType.String, pageCount);
                // A non-null sheet sends its fields even when IsCoversheetSelected is false. Only
                // the IsCoversheet parameter reflects that selection.
                db.AddInParameter(command, "CoverSheetTo", DbType.String, coverSheet != null ? coverSheet.FaxDestination : null);
                db.AddInParameter(command, "CoverSheetFrom", DbType.String, coverSheet != null ? coverSheet.FaxSender : null);
                db.AddInParameter(command, "CoverSheetSubject", DbType.String, coverSheet != null ? coverSheet.Subject : null);
                db.AddInParameter(command, "CoverSheetCompany", DbType.String, coverSheet != null ? coverSheet.Company : null);
                db.AddInParameter(command, "CoverSheetDate", DbType.String, DateTime.Now);
                db.AddInParameter(command, "CoverSheetNote", DbType.String, coverSheet != null ? coverSheet.Notes : null);
                db.AddInParameter(command, "IsCoversheet", DbType.Boolean, isCoversheet);
                // faxCommand is sent unchanged as ANSI text. FC-FORWARD applies only when the
                // caller leaves the argument out.
                db.AddInParameter(command, "Command", DbType.AnsiString, faxCommand);
                db.ExecuteNonQuery(command);
            }
            return valuesReturn;
        }

        /// <summary>
        /// Does the same forward and audit steps as QueueFax for each number, but returns no
        /// tracking numbers. It then sets the original Voicert row to FC-RESEND. The cover sheet
        /// must be non-null, as in QueueFax.
        /// </summary>
        public void QueueFaxAsResend(int trackingNumber, Collection<string> numbers, string source, string userID, string pageCount, FaxCoverSheet coverSheet)
        {
            var db = new SqlDatabase(ConnectionString);

            // No dictionary is built here, so a number that appears twice is forwarded twice, each
            // time with its own tracking number, instead of throwing.
            foreach (var number in numbers)
            {
                int newTrackingNumber = Transaction.GetTrackingNumber(userID, ConnectionString);
                if (newTrackingNumber == -1)
                {
                    throw new Exception("Could not get a new tracking number!");
                }

                var command = db.GetStoredProcCommand("FC_ForwardFax");

                db.AddInParameter(command, "SourceProc", DbType.String, source);
                db.AddInParameter(command, "SourceUser", DbType.String, userID);
                db.AddInParameter(command, "OldTrackNo", DbType.Int32, trackingNumber);
                db.AddInParameter(command, "NewTrackNo", DbType.Int32, newTrackingNumber);
                db.AddInParameter(command, "DialString", DbType.String, String.Format("{0}#{1}", userID, number));
                db.AddInParameter(command, "PageString", DbType.String, pageCount);
                db.AddInParameter(command, "CoverSheetTo", DbType.String, coverSheet.FaxDestination);
                db.AddInParameter(command, "CoverSheetFrom", DbType.String, coverSheet.FaxSender);
                db.AddInParameter(command, "CoverSheetSubject", DbType.String, coverSheet.Subject);
                db.AddInParameter(command, "CoverSheetCompany", DbType.String, coverSheet.Company);
                db.AddInParameter(command, "CoverSheetDate", DbType.String, DateTime.Now);
                db.AddInParameter(command, "CoverSheetNote", DbType.String, coverSheet.Notes);
                db.ExecuteNonQuery(command);

                DbCommand auditCommand = db.GetStoredProcCommand("Auditing_Insert");
                db.AddInParameter(auditCommand, "AuditEvent", DbType.Int16, (int)AuditEvents.TP_Queued);
                db.AddInParameter(auditCommand, "IsChangingData", DbType.Boolean, false);
                db.AddInParameter(auditCommand, "UserID", DbType.AnsiString, userID);
                db.AddInParameter(auditCommand, "TrackingNumber", DbType.Int32, trackingNumber);
                db.AddInParameter(auditCommand, "AuditChanges", DbType.Xml,
                                  String.Format(
                                      "<Changes><Change group=\"Transaction\"><Fax>Old TrackNo: {0} - New TrackNo: {1} - Destination: {2}</Fax></Change><Notes>Forwarded fax</Notes></Changes>",
                                      trackingNumber, newTrackingNumber, number));
                db.ExecuteNonQuery(auditCommand);
            }

            // Runs once, after the loop, keyed by the original tracking number. With an empty
            // numbers collection nothing is forwarded but the status still changes. An exception
            // inside the loop skips this update.
            var cmd = db.GetSqlStringCommand("UPDATE Voicert SET [Status] = 'FC-RESEND' WHERE TrackNo=@TrackingNumber");
            db.AddInParameter(cmd, "TrackingNumber", DbType.Int32, trackingNumber);
            db.ExecuteNonQuery(cmd);
        }

        //RotateFax
        public void RotateFax(string userID, string source, int trackingNumber, int degrees)
        {
            var db = new SqlDatabase(ConnectionString);
            // Asks for the rotation by inserting an interproc record addressed to ImageAgent with
            // command Flip. Parm1 carries the tracking number, Parm2 the degrees, and Closed is
            // "N". The audit row is written afterwards as a separate command.
            var command = db.GetStoredProcCommand("InsertInterprocRecord");

            db.AddInParameter(command, "SourceProc", DbType.String, source);
            db.AddInParameter(command, "DestProc", DbType.String, "ImageAgent");
            db.AddInParameter(command, "Cmd", DbType.String, "Flip");
            db.AddInParameter(command, "Received", DbType.String, "");
            db.AddInParameter(command, "Parm1", DbType.Int32, trackingNumber);
            db.AddInParameter(command, "Parm2", DbType.Int32, degrees);
            db.AddInParameter(command, "Closed", DbType.String, "N");

            db.ExecuteNonQuery(command);

            var auditCommand = db.GetStoredProcCommand("Auditing_Insert");
            db.AddInParameter(auditCommand, "AuditEvent", DbType.Int16, (int)AuditEvents.IS_TransactionRotated);
            db.AddInParameter(auditCommand, "IsChangingData", DbType.Boolean, false);
            db.AddInParameter(auditCommand, "UserID", DbType.AnsiString, userID);
            db.AddInParameter(auditCommand, "TrackingNumber", DbType.Int32, trackingNumber);
            // With no arguments, String.Format returns the text unchanged, since it has no
            // placeholders. Unlike the forward audits, this XML holds no tracking numbers; the
            // number is kept only in the TrackingNumber parameter.
            db.AddInParameter(auditCommand, "AuditChanges", DbType.Xml,
                              String.Format(
                                  "<Changes><Change group=\"Transaction\"/><Notes>Rotated transaction</Notes></Changes>"));
            db.ExecuteNonQuery(auditCommand);
        }

        public string GetPreviousFaxDestination(int trackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            // Inline SQL reading DestFaxNo from FC_FaxItems in the Voicert database by three-part
            // name. Convert.ToString turns a null or DBNull scalar into an empty string, so an
            // unknown tracking number gives String.Empty. If several rows match, only the first
            // value is returned.
            var command = db.GetSqlStringCommand("SELECT [DestFaxNo] FROM [Voicert].[dbo].[FC_FaxItems] WHERE TrackNo=@TrackingNumber");
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);

            return Convert.ToString(db.ExecuteScalar(command));
        }

        /// <summary>
        /// Always returns a new ExtendedFaxData. When the procedure finds no row, none of its
        /// properties are assigned here. The out-parameter overload reports that case by returning
        /// false.
        /// </summary>
        public ExtendedFaxData GetFaxData(int trackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetExtendedFaxDataByTrackNo");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);

            var ds = db.ExecuteDataSet(command);

            var extendedData = new ExtendedFaxData();
            if (ds.Tables[0].Rows.Count == 0)
            {
                return extendedData;
            }
            var row = ds.Tables[0].Rows[0];
            // DBNull.ToString gives an empty string, so null text columns become empty strings,
            // and numeric columns go through the ToInt extension. Several column names differ from
            // the property names: RecvPortID, RecvConnectTime, FirstName and LastName feed
            // ReceivePortID, ReceiveConnectTime, UserFirstName and UserLastName.
            extendedData.IDFieldSource = row["IDFieldSource"].ToString();
            extendedData.RemoteID = row["RemoteID"].ToString();
            extendedData.PagesReceived = row["PagesReceived"].ToString().ToInt();
            extendedData.ReceivePortID = row["RecvPortID"].ToString().ToInt();
            extendedData.ReceiveConnectTime = row["RecvConnectTime"].ToString();
            extendedData.ReceiveStatus = row["ReceiveStatus"].ToString();
            extendedData.ServerID = row["ServerID"].ToString().ToInt();
            extendedData.MachineID = row["MachineID"].ToString().ToInt();
            extendedData.IDFieldValue = row["IDFieldValue"].ToString();
            extendedData.ImageRes = row["ImageRes"].ToString();
            extendedData.PagesToSend = row["PagesToSend"].ToString();
            extendedData.UserID = row["UserID"].ToString();
            extendedData.UserTeam = row["UserTeam"].ToString();
            extendedData.UserFirstName = row["FirstName"].ToString();
            extendedData.UserLastName = row["LastName"].ToString();
            extendedData.UserTeamName = row["UserTeamName"].ToString();

            return extendedData;
        }

        /// <summary>
        /// Same procedure and column mapping as the object-returning GetFaxData, but each field
        /// comes back through an out parameter. Returns true when a row exists.
        /// </summary>
        public bool GetFaxData(int trackingNumber, out string IDFieldSource, out string RemoteID, out int PagesReceived, out int RecvPortID, out string RecvConnectTime, out string ReceiveStatus, out int ServerID, out int MachineID, out string IDFieldValue, out string ImageRes, out string PagesToSend, out string UserID, out string UserTeam, out string UserFirstName, out string UserLastName, out string UserTeamName)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetExtendedFaxDataByTrackNo");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);

            var ds = db.ExecuteDataSet(command);

            // C# requires every out parameter to be set before returning. So the not-found path
            // sets strings to String.Empty and numbers to 0, then returns false.
            if (ds.Tables[0].Rows.Count == 0)
            {
                IDFieldSource = String.Empty;
                RemoteID = String.Empty;
                PagesReceived = 0;
                RecvPortID = 0;
                RecvConnectTime = String.Empty;
                ReceiveStatus = String.Empty;
                ServerID = 0;
                MachineID = 0;
                IDFieldValue = String.Empty;
                ImageRes = String.Empty;
                PagesToSend = String.Empty;
                UserID = String.Empty;
                UserTeam = String.Empty;
                UserFirstName = String.Empty;
                UserLastName = String.Empty;
                UserTeamName = String.Empty;
                return false;
            }
            var row = ds.Tables[0].Rows[0];
            IDFieldSource = row["IDFieldSource"].ToString();
            RemoteID = row["RemoteID"].ToString();
            PagesReceived = row["PagesReceived"].ToString().ToInt();
            RecvPortID = row["RecvPortID"].ToString().ToInt();
            RecvConnectTime = row["RecvConnectTime"].ToString();
            ReceiveStatus = row["ReceiveStatus"].ToString();
            ServerID = row["ServerID"].ToString().ToInt();
            MachineID = row["MachineID"].ToString().ToInt();
            IDFieldValue = row["IDFieldValue"].ToString();
            ImageRes = row["ImageRes"].ToString();
            PagesToSend = row["PagesToSend"].ToString();
            UserID = row["UserID"].ToString();
            UserTeam = row["UserTeam"].ToString();
            UserFirstName = row["FirstName"].ToString();
            UserLastName = row["LastName"].ToString();
            UserTeamName = row["UserTeamName"].ToString();

            return true;
        }

        /// <summary>
        /// Returns the first result set unchanged; its columns are whatever
        /// FCU_GetLineRangesForTeam selects.
        /// </summary>
        public DataTable GetLineRangesForTeam(string team)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetLineRangesForTeam");
            db.AddInParameter(command, "Team", DbType.String, team);

            var ds = db.ExecuteDataSet(command);
            return ds.Tables[0];
        }

        //GetReadyFaxItemsByTrackno
        public bool GetReadyFaxItemsByTrackno(int trackNo, ref string team, ref string userId)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetReadyFaxItemsByTrackNo");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackNo);

            var ds = db.ExecuteDataSet(command);
            // When no row is found, team and userId keep the values the caller passed in and false
            // is returned. Otherwise both are taken from the first row.
            if (ds.Tables[0].Rows.Count == 0)
            {
                return false;
            }
            var drow = ds.Tables[0].Rows[0];
            team = drow["Team"].ToString();
            userId = drow["UserID"].ToString();

            return true;
        }

        /// <summary>
        /// Runs the same procedure with the same mapping as GetReadyFaxItemsByTrackno, so both
        /// methods return the same result for a given tracking number.
        /// </summary>
        public bool GetFaxItemsByTrackno(int trackNo, ref string team, ref string userId)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetReadyFaxItemsByTrackNo");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackNo);
            
            var ds = db.ExecuteDataSet(command);
            if (ds.Tables[0].Rows.Count == 0)
            {
                
                return false;
            }
            var drow = ds.Tables[0].Rows[0];
            team = drow["Team"].ToString();
            userId = drow["UserID"].ToString();

            return true;
        }

        public bool AlreadyCallingSamePhoneNumber(string destFaxNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_AlreadyCallingSamePhoneNumber");
            db.AddInParameter(command, "DestFaxNo", DbType.String, destFaxNumber);

            // The scalar is unboxed straight to int. Any positive value means the procedure
            // matched at least one record for this destination number.
            var ret = (int)db.ExecuteScalar(command);

            return ret > 0;
        }

        /// <summary>
        /// Returns the first result set of FCU_GetFaxCertsReadyToSend without filtering it further.
        /// </summary>
        public DataTable GetFaxCertsReadyToSend()
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetFaxCertsReadyToSend");
           
            var ds = db.ExecuteDataSet(command);

            return ds.Tables[0];
        }

        /// <summary>
        /// Update the failover cover flag on the fax
        /// </summary>
        /// <param name="trackingNumber">The tracking numberof the fax</param>
        /// <param name="processedByFailoverSystem">The processed by failover value</param>
        public void UpdateFailoverFlag(int trackingNumber, bool processedByFailoverSystem)
        {
            var db = new SqlDatabase(ConnectionString);
            // Sends the flag as a boolean for the given tracking number and returns nothing.
            // Whether any row changed is not reported.
            var command = db.GetStoredProcCommand("OutgoingFaxAttempts_UpdateFailoverFlag");
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
            db.AddInParameter(command, "ProcessedByFailoverSystem", DbType.Boolean, processedByFailoverSystem);
            db.ExecuteNonQuery(command);
        }

        /// <summary>
        /// Gets faxes that failed and are ready to retry
        /// </summary>
        /// <returns>The list of faxes that are ready to be retried</returns>
        public DataTable GetFailedFaxesToRetry()
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetFailedFaxesToRetry");

            var ds = db.ExecuteDataSet(command);

            return ds.Tables[0];
        }

        /// <summary>
        /// Get all faxes that are ready to send
        /// </summary>
        /// <returns>A datatable listing all faxes that are ready to be sent</returns>
        public DataTable GetFaxesReadyToSend()
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetFaxesReadyToSend");

            var ds = db.ExecuteDataSet(command);

            return ds.Tables[0];
        }

        /// <summary>
        /// Like the other parameterless readers in this region, it returns only Tables[0]. If the
        /// procedure produced no result set, the index would throw.
        /// </summary>
        public DataTable GetFaxcertFormSendInterproc()
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetFaxcertFormSendInterproc");

            var ds = db.ExecuteDataSet(command);

            return ds.Tables[0];
        }

        public DataTable GetFaxcertForwardsInterproc()
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetFaxcertForwardsInterproc");

            var ds = db.ExecuteDataSet(command);

            return ds.Tables[0];
        }

        /// <summary>
        /// Reads the Cnt column of the first row and compares its ToInt value with zero. The
        /// procedure must return at least one row, or Rows[0] throws.
        /// </summary>
        public bool PendingCoversheetRequest(int trackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_CoversheetRequested");
            db.AddInParameter(command, "TrackNo", DbType.String, trackingNumber);

            return db.ExecuteDataSet(command).Tables[0].Rows[0]["Cnt"].ToString().ToInt() > 0;
        }

        #endregion FAXCERT related methods

        #region FAXCERT Update functions
        /// <summary>
        /// Returns the first row of VC_GetVoicertStatus, or null when there is none. The row stays
        /// attached to its DataTable, and callers read columns such as Status, TranTeam, TranType
        /// and TWSGApp by name.
        /// </summary>
        public DataRow GetVoicertInfo(int trackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("VC_GetVoicertStatus");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);

            var ds = db.ExecuteDataSet(command);
            DataRow retVal = null;
            if (ds.Tables[0].Rows.Count > 0)
            {
                retVal = ds.Tables[0].Rows[0];
                
            }


            return retVal;
        }

        /// <summary>
        /// Runs the same procedure but returns the Status text and copies TranTeam, TranType and
        /// TWSGApp into the ref arguments. When no row is found, the ref arguments keep their
        /// incoming values and String.Empty is returned.
        /// </summary>
        [Obsolete("This is Deprecated- Use GetVoicertInfo without ref paramters ", false)]
        public string GetVoicertInfo(int trackingNumber, ref string tranTeam, ref string tranType, ref string twsgApp)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("VC_GetVoicertStatus");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);

            var ds = db.ExecuteDataSet(command);
            if (ds.Tables[0].Rows.Count > 0)
            {
                var row = ds.Tables[0].Rows[0];
                var status  = row["Status"].ToString();

                tranTeam = row["TranTeam"].ToString();
                tranType = row["TranType"].ToString();
                twsgApp = row["TWSGApp"].ToString();

                return status;
            }

            return string.Empty;
        }

        /// <summary>
        /// Updates voicert status by checking for original status
        /// </summary>
        /// <param name="trackNo">The voicert tracking number</param>
        /// <param name="oldStatus">The status to check for</param>
        /// <param name="newStatus">The new status</param>
        public void FC_UpdateVoicert(int trackNo, string oldStatus, string newStatus)
        {
            var db = new SqlDatabase(ConnectionString);
            using (var command = db.GetStoredProcCommand("Voicert_UpdateByTrackingNumberAndStatus"))
            {
                // Sends the new status together with the expected previous one. This instance
                // overload and the static overload send identical parameters; they differ only in
                // where the connection string comes from.
                db.AddInParameter(command, "TrackNo", DbType.Int32, trackNo);
                db.AddInParameter(command, "TransactionStatus", DbType.AnsiString, newStatus);
                db.AddInParameter(command, "PreviousTransactionStatus", DbType.AnsiString, oldStatus);
                db.ExecuteNonQuery(command);
            }
        }

        /// <summary>
        /// Updates voicert status by checking for original status
        /// </summary>
        /// <param name="trackNo">The voicert tracking number</param>
        /// <param name="oldStatus">The status to check for</param>
        /// <param name="newStatus">The new status</param>
        /// <param name="connectionString">The connection string to use</param>
        public static void FC_UpdateVoicert(int trackNo, string oldStatus, string newStatus, string connectionString)
        {
            var db = new SqlDatabase(connectionString);
            using (var command = db.GetStoredProcCommand("Voicert_UpdateByTrackingNumberAndStatus"))
            {
                db.AddInParameter(command, "TrackNo", DbType.Int32, trackNo);
                db.AddInParameter(command, "TransactionStatus", DbType.AnsiString, newStatus);
                db.AddInParameter(command, "PreviousTransactionStatus", DbType.AnsiString, oldStatus);
                db.ExecuteNonQuery(command);
            }
        }

        /// <summary>
        /// Updates page counts and datesent of the fax item
        /// </summary>
        /// <param name="trackingnumber">The tracking number</param>
        /// <param name="pagecount">Number of pages</param>
        /// <param name="dateSent">The date this fax was sent</param>
        public void UpdatePageCountAndDateSent(int trackingnumber, int pagecount, DateTime dateSent)
        {
            // Failures are logged at Error level through Log.LogEvent and not rethrown, so the
            // caller carries on as though the update succeeded.
            try
            {
                var db = new SqlDatabase(ConnectionString);
                // Inline parameterized SQL that sets PagesSent and DateSent on every FC_FaxItems
                // row with this TrackNo. No matching rows is not treated as an error.
                string sql = @"UPDATE FC_FaxItems SET PagesSent = @PageCount, DateSent = @DateSent WHERE TrackNo = @TrackingNumber";

                using (var command = db.GetSqlStringCommand(sql))
                {
                    db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingnumber);
                    db.AddInParameter(command, "PageCount", DbType.Int32, pagecount);
                    db.AddInParameter(command, "DateSent", DbType.DateTime, dateSent);
                    db.ExecuteNonQuery(command);
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("FaxDataAccess.UpdatePageCountAndDateSent", ExceptionHelper.ExceptionAsText(ex), "General", 1, 500, TraceEventType.Error);
            }
        }

        /// <summary>
        /// Updates a voicert by status and checks for the original status
        /// </summary>
        /// <param name="trackNo">The voicert tracking number</param>
        /// <param name="oldStatus">The status to check for</param>
        /// <param name="newStatus">The new status</param>
        /// <param name="complete">Mark complete</param>
        public void UpdateVoicert(int trackNo, string oldStatus, string newStatus, bool complete)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("Transaction_UpdateVoicertByTrackNoAndStatus");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackNo);
            db.AddInParameter(command, "TransactionStatus", DbType.AnsiString, newStatus);
            db.AddInParameter(command, "PreviousTransactionStatus", DbType.AnsiString, oldStatus);
            // The bool is sent as the ANSI text "Y" or "N", not as a bit.
            db.AddInParameter(command, "Complete", DbType.AnsiString, complete ? "Y" : "N");
            db.ExecuteNonQuery(command);
        }

        /// <summary>
        /// Creates the fax record through FC_CreateFaxcert from the individual fax details plus the
        /// receive and user data. Returns the TrackNo read from the result. Optional arguments
        /// default to null or 0 and are passed through unchanged, except machineID, which defaults
        /// to 1.
        /// </summary>
        public int CreateFaxTransaction(FaxTransaction.IndividualFaxDetails faxTransaction, int cmdTrackingNumber, int groupFirstTrackingNumber, int serverID, int machineID = 1,
            string idFieldSource = null, string idFieldValue = null, string remoteID = null,
            int pagesReceived = 0, int recvPortID = 0, string recvConnectTime = null, string receiveStatus = null,
            string imageRes = null, string pagesToSend = null, int bundledWith = 0,
            string userID = null, string UserFirstName = null, string UserLastName = null, string userTeam = null, string userTeamName = null)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FC_CreateFaxcert");

            db.AddInParameter(command, "TrackNo", DbType.Int32, faxTransaction.TrackingNumber);
            // CmdTrackNo and GroupFirstTrackNo are filled from the cmdTrackingNumber and
            // groupFirstTrackingNumber arguments.
            db.AddInParameter(command, "CmdTrackNo", DbType.Int32, cmdTrackingNumber);
            db.AddInParameter(command, "GroupFirstTrackNo", DbType.Int32, groupFirstTrackingNumber);
            db.AddInParameter(command, "DtmfString", DbType.String, faxTransaction.DtmfString);
            db.AddInParameter(command, "UserID", DbType.String, userID);
            // First and last name are joined with one space. String.Format treats null arguments
            // as empty, so "Ann" and "Lee" give "Ann Lee", while both defaults give a single space
            // rather than null.
            db.AddInParameter(command, "UserName", DbType.String, String.Format("{0} {1}", UserFirstName, UserLastName));
            db.AddInParameter(command, "UserTeam", DbType.String, userTeam);
            db.AddInParameter(command, "UserTeamName", DbType.String, userTeamName);
            db.AddInParameter(command, "TranType", DbType.String, faxTransaction.TranType);
            db.AddInParameter(command, "TranTeam", DbType.String, faxTransaction.TranTeam);
            db.AddInParameter(command, "Status", DbType.String, faxTransaction.Status);
            db.AddInParameter(command, "OpCode", DbType.String, faxTransaction.OpCode);
            db.AddInParameter(command, "PhoneNumber", DbType.String, faxTransaction.PhoneNumber);
            db.AddInParameter(command, "DestName", DbType.String, faxTransaction.DestName);

            db.AddInParameter(command, "serverID", DbType.Int32, serverID);
            db.AddInParameter(command, "machineID", DbType.Int32, machineID);
            db.AddInParameter(command, "idFieldSource", DbType.String, idFieldSource);
            db.AddInParameter(command, "idFieldValue", DbType.String, idFieldValue);

            db.AddInParameter(command, "remoteID", DbType.String, remoteID);
            db.AddInParameter(command, "pagesReceived", DbType.Int32, pagesReceived);
            db.AddInParameter(command, "recvPortID", DbType.Int32, recvPortID);
            db.AddInParameter(command, "recvConnectTime", DbType.String, recvConnectTime);

            db.AddInParameter(command, "receiveStatus", DbType.String, receiveStatus);
            db.AddInParameter(command, "imageRes", DbType.String, imageRes);
            db.AddInParameter(command, "pagesToSend", DbType.String, pagesToSend);

            db.AddInParameter(command, "bundledWith", DbType.Int32, bundledWith);

            // The procedure must return a result set whose first row has a TrackNo column. An
            // empty result makes Rows[0] throw, and the value goes through ToInt before it is
            // returned.
            var newTrackingNumber = db.ExecuteDataSet(command).Tables[0].Rows[0]["TrackNo"].ToString().ToInt();
            return newTrackingNumber;
        }

        /// <summary>
        /// Copies the indexing data from one tracking
        /// number to another.
        /// </summary>
        /// <param name="oldTrackingNumber"></param>
        /// <param name="newTrackingNumber"></param>
        public void CopyIndexingData(int oldTrackingNumber, int newTrackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            // Copies from SrcTrackNo to DestTrackNo, so the order of the two arguments decides the
            // direction of the copy.
            var command = db.GetStoredProcCommand("VCCopyIndexingData");
            db.AddInParameter(command, "SrcTrackNo", DbType.Int32, oldTrackingNumber);
            db.AddInParameter(command, "DestTrackNo", DbType.Int32, newTrackingNumber);

            db.ExecuteNonQuery(command);
        }

        public void AssignPermissions(int trackingNumber, string tranTeam, string twsgApp)
        {
            var db = new SqlDatabase(ConnectionString);
            // The two overloads call different procedures. This one sends explicit team and
            // application values to AssignPermissions; the other sends only the tracking number to
            // AssignPermissions2.
            var command = db.GetStoredProcCommand("AssignPermissions");
            db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);
            db.AddInParameter(command, "Team", DbType.AnsiString, tranTeam);
            db.AddInParameter(command, "TwsgApp", DbType.AnsiString, twsgApp);

            db.ExecuteNonQuery(command);
        }

        public void AssignPermissions(int trackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("AssignPermissions2");
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
            db.ExecuteNonQuery(command);
        }

        public void StartInterproc(int cmdTrackingNumber, string status)
        {
            var db = new SqlDatabase(ConnectionString);
            // StartInterproc, FinishInterproc and ResetInterproc all find the interproc record by
            // its command tracking number. Start sends a status, Finish sends a status plus a
            // result text, and Reset sends the number alone.
            var command = db.GetStoredProcCommand("VC_StartInterproc");
            db.AddInParameter(command, "CmdTrackNo", DbType.Int32, cmdTrackingNumber);
            db.AddInParameter(command, "Status", DbType.AnsiString, status);

            db.ExecuteNonQuery(command);
        }

        public void FinishInterproc(int cmdTrackingNumber, string status, string result)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("VC_FinishInterproc");
            db.AddInParameter(command, "CmdTrackNo", DbType.Int32, cmdTrackingNumber);
            db.AddInParameter(command, "Status", DbType.AnsiString, status);
            db.AddInParameter(command, "Result", DbType.AnsiString, result);

            db.ExecuteNonQuery(command);
        }

        //to reset
        public void ResetInterproc(int cmdTrackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("VC_ResetInterproc");
            db.AddInParameter(command, "CmdTrackNo", DbType.Int32, cmdTrackingNumber);

            db.ExecuteNonQuery(command);
        }

        /// <summary>
        /// Gets faxes received, but with an error (credentials are either missing or incorrect)
        /// </summary>
        /// <returns>A list of tracking numbers and other identifying information for faxes with errors</returns>
        public DataTable GetFaxesReceivedWithError()
        {
            // Returns the first result set of FCU_GetVoicertWErr as it is. Its columns come from
            // the procedure.
            var db = new SqlDatabase(ConnectionString);
            var command = db.GetStoredProcCommand("FCU_GetVoicertWErr");

            var ds = db.ExecuteDataSet(command);

           return ds.Tables[0];
        }

        /// <summary>
        /// Creates an inbound fax list.
        /// </summary>
        /// <param name="trackNo">Tracking number on mgf_trans</param>
        /// <param name="remoteID">Remote ID - should be the team, but COULD be the customer ID in the right circumstances</param>
        /// <param name="dateCreated">The date this transaction was created</param>
        public void InboundFaxListCreate(int trackNo, DateTime dateCreated, string remoteID, string assignedTeamID)
        {
            var db = new SqlDatabase(ConnectionString);
            const string sql = "InboundFaxList_Create";

            // The instance and static overloads send the same four parameters to
            // InboundFaxList_Create, with assignedTeamID passed as ANSI text next to RemoteID. The
            // static overload takes the connection string explicitly.
            var command = db.GetStoredProcCommand(sql);
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackNo);
            db.AddInParameter(command, "DateCreated", DbType.DateTime, dateCreated);
            db.AddInParameter(command, "RemoteID", DbType.AnsiString, remoteID);
            db.AddInParameter(command, "AssignedTeamID", DbType.AnsiString, assignedTeamID);

            db.ExecuteNonQuery(command);

        }

        public static void InboundFaxListCreate(int trackNo, DateTime dateCreated, string remoteID, string assignedTeamID,
                                                string connectionString)
        {
            var db = new SqlDatabase(connectionString);
            string sql = "InboundFaxList_Create";

            var command = db.GetStoredProcCommand(sql);
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackNo);
            db.AddInParameter(command, "DateCreated", DbType.DateTime, dateCreated);
            db.AddInParameter(command, "RemoteID", DbType.AnsiString, remoteID);
            db.AddInParameter(command, "AssignedTeamID", DbType.AnsiString, assignedTeamID);

            db.ExecuteNonQuery(command);
        }

        public void TransferProcessFax(int trackNo, string teamID)
        {
            var db = new SqlDatabase(ConnectionString);
            // Sends the tracking number and team ID to TransferProcess_ProcessFax and returns
            // nothing back to the caller.
            const string sql = "TransferProcess_ProcessFax";

            var command = db.GetStoredProcCommand(sql);
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackNo);
            db.AddInParameter(command, "TeamID", DbType.AnsiString, teamID);

            db.ExecuteNonQuery(command);
        }

        /// <summary>
        /// Add a fax to the "failed fax list" (so the user knows it failed and can resend it).
        /// </summary>
        /// <param name="trackingNumber">The fax tracking number</param>
        /// <param name="dateFailed">The date the failure was detected</param>
        /// <param name="sendingUserID">The user that originall sent the fax</param>
        /// <param name="sendingTeamID">The sending team id</param>
        /// <param name="recipientID">The recipient ID (remote ID)</param>
        /// <param name="reasonCode">The code reason (see Core.FaxUtilities.FaxCodes for code and translations)</param>
        /// <param name="reasonDescription">The reason description (optional, will be computed by code if not set)</param>
        public void FailedFaxListCreate(int trackingNumber, DateTime dateFailed, string sendingUserID, string sendingTeamID, string recipientID, 
            int reasonCode = 0, string reasonDescription = null)
        {

            // The defaults send ReasonCode 0 and a null ReasonDescription. This method computes no
            // description itself; a null one is passed through unchanged.
            var db = new SqlDatabase(ConnectionString);
            const string sql = "FailedFaxList_Create";

            var command = db.GetStoredProcCommand(sql);
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
            db.AddInParameter(command, "DateFailed", DbType.DateTime, dateFailed);
            db.AddInParameter(command, "SendingUserID", DbType.AnsiString, sendingUserID);
            db.AddInParameter(command, "SendingTeamID", DbType.AnsiString, sendingTeamID);
            db.AddInParameter(command, "RecipientID", DbType.AnsiString, recipientID);
            db.AddInParameter(command, "ReasonCode", DbType.Int32, reasonCode);
            db.AddInParameter(command, "ReasonDescription", DbType.AnsiString, reasonDescription);

            db.ExecuteNonQuery(command);
        }

        public void UpdateFaxItemsStatus(int trackingNumber, string status)
        {
            var db = new SqlDatabase(ConnectionString);
            // Sends the new status as ANSI text for the tracking number. Any check of the old
            // status is left to the procedure.
            const string sql = "FC_FaxItemsUpdateStatus";

            var command = db.GetStoredProcCommand(sql);
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
            db.AddInParameter(command, "Status", DbType.AnsiString, status);
            db.ExecuteNonQuery(command);
        }

        public void MarkFaxCertDone(int trackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            // Takes only the tracking number. Fax_MarkComplete decides which records count as
            // complete.
            using (var command = db.GetStoredProcCommand("Fax_MarkComplete"))
            {
                db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
                db.ExecuteNonQuery(command);
            }
        }

        public void DeleteInboundFaxlistItem(int trackingNumber)
        {
            var db = new SqlDatabase(ConnectionString);
            // Removes the inbound list entry for this tracking number through
            // InboundFaxList_DeleteTransaction. A number with no entry is not reported as an error
            // here.
            const string sql = "InboundFaxList_DeleteTransaction";

            var command = db.GetStoredProcCommand(sql);
            db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
            db.ExecuteNonQuery(command);
        }
        #endregion


        #region FAXCERT Magic Fax Number methods

        /// <summary>
        /// Tests to see if a phone number is a configured Magic Fax Number
        /// </summary>
        /// <param name="phoneNumber">The phone number to test</param>
        /// <returns>True if this phone number is a configured Magic Fax Number, or False if not</returns>
        public bool IsMagicFaxNumber(string phoneNumber)
        {
            // COUNT(1) returns one integer row even when nothing matches, so the int cast sees 0
            // for an unknown number. Any count above zero means the number is configured.
            var sql = @"SELECT COUNT(1) FROM FC_PhoneNums WHERE DestFaxNo = @DestFaxNo";

            var db = new SqlDatabase(ConnectionString);
            using (var command = db.GetSqlStringCommand(sql))
            {
                db.AddInParameter(command, "DestFaxNo", DbType.AnsiString, phoneNumber);
                return (int)db.ExecuteScalar(command) > 0;
            }
        }

        /// <summary>
        /// Gets the team/user destination for a magic fax number
        /// </summary>
        /// <param name="phoneNumber">The number to test</param>
        /// <returns>The Team/UserID designated for this fax</returns>
        public string GetMagicFaxAsignee(string phoneNumber)
        {
            // Any failure returns String.Empty. That includes no matching row, where Rows[0]
            // throws IndexOutOfRangeException, as well as a database error. If one number has
            // several rows the first is used, and with no ORDER BY the SQL does not fix which row
            // comes first.
            try
            {
                var sql = @"SELECT UserIDorTeam FROM FC_PhoneNums WHERE DestFaxNo = @DestFaxNo";

                var db = new SqlDatabase(ConnectionString);
                using (var command = db.GetSqlStringCommand(sql))
                {
                    db.AddInParameter(command, "DestFaxNo", DbType.AnsiString, phoneNumber);
                    var ds = db.ExecuteDataSet(command);
                    return ds.Tables[0].Rows[0]["UserIDorTeam"].ToString();
                }
            }
            catch (Exception)
            {
                return String.Empty;
            }
        }
        #endregion
    }
}
