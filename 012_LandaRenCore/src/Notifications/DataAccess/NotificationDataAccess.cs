using System;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Xml;

namespace LandaRen.Core.Notifications.DataAccess
{
    /// <summary>
    /// Implements the NotificationDataAccess class
    /// </summary>
    public class NotificationDataAccess
    {
        #region Properties
        /// <summary>
        /// Gets or sets the connection string property for data access.
        /// </summary>
        public string ConnectionString { get; set; }
        #endregion

        #region Constructors
        /// <summary>
        /// Default constructor that takes in a connection string
        /// </summary>
        /// <param name="connectionString"></param>
        public NotificationDataAccess(string connectionString) { this.ConnectionString = connectionString; }
        #endregion

        #region Methods
        /// <summary>
        /// Determines if the passed in domain is within the system's trusted network
        /// </summary>
        /// <param name="domain"></param>
        /// <returns></returns>
        public bool IsInTrustedDomain(string domain)
        {
            // A new SqlDatabase is built from the connection string on every call. No connection
            // is held by this class between calls, so changing ConnectionString affects the next
            // call.
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            using (var dbCmd = db.GetStoredProcCommand("FC_Blacklist_ItemExists"))
            {
                db.AddInParameter(dbCmd, "Number", DbType.AnsiString, domain);
                db.AddInParameter(dbCmd, "BlacklistTypeID", DbType.Int32, 3);
                // The trusted check passes when the count returned by the procedure is above zero,
                // and the lookup is limited to the list selected by type 3. A null or non-int
                // scalar makes the cast throw instead of returning false.
                return (int)db.ExecuteScalar(dbCmd) > 0;
            }
        }

        /// <summary>
        /// Gets the list of people to notifiy from the database
        /// </summary>
        /// <param name="rhaID"></param>
        /// <param name="ds"></param>
        public void GetListOfPeopleToNotify(string rhaID, ref NotificationsDataSet ds)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            var dbCmd = db.GetStoredProcCommand("GetNotificationList");
            db.AddInParameter(dbCmd, "RHA_ID", DbType.String, rhaID);
            db.AddInParameter(dbCmd, "Scope", DbType.String, "MORE");
            // Rows are loaded into the caller's existing dataset, in its NotificationPeople table,
            // and any rows already there are kept. The ref keyword is not needed for this, since
            // only the contents of the dataset change.
            db.LoadDataSet(dbCmd, ds, ds.NotificationPeople.TableName);
        }

        /// <summary>
        /// Gets the notification history events.
        /// </summary>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <returns></returns>
        public NotificationsDataSet.NotificationHistoryDataTable GetNotificationHistoryEvents(int trackingNumber)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            DbCommand dbCmd = db.GetStoredProcCommand("NotificationHistory_GetScreenHistory");
            db.AddInParameter(dbCmd, "TrackingNumber", DbType.Int32, trackingNumber);
            NotificationsDataSet ds = new NotificationsDataSet();
            db.LoadDataSet(dbCmd, ds, ds.NotificationHistory.TableName);
            return ds.NotificationHistory;
        }

        /// <summary>
        /// Inserts a new Notification record 
        /// </summary>
        /// <param name="actionKey"></param>
        /// <param name="notificationTo"></param>
        /// <param name="notificationFrom"></param>
        /// <param name="notificationFlag"></param>
        /// <param name="trackingNumber"></param>
        /// <param name="eventType"></param>
        /// <param name="notificationGroupID"></param>
        public void Insert(Guid actionKey, string notificationTo, string notificationFrom, char notificationFlag, int trackingNumber, string eventType, Guid notificationGroupID)
        {
            // An empty action key is rejected before any database work, so a failed check never
            // leaves a notification or audit row behind.
            if (actionKey == Guid.Empty)
                throw new ArgumentException("ActionKey must be set prior to notification insert", "actionKey");

            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            DbCommand dbCmd = db.GetStoredProcCommand("SubmitNotificationRequest");
            db.AddInParameter(dbCmd, "ActionKey", DbType.Guid, actionKey);
            db.AddInParameter(dbCmd, "NotificationTo", DbType.String, notificationTo);
            // The single flag character is sent as a one-character string, for example 'G' becomes
            // "G".
            db.AddInParameter(dbCmd, "ToFlag", DbType.String, notificationFlag.ToString());
            db.AddInParameter(dbCmd, "TrackNo", DbType.Int32, trackingNumber);
            db.AddInParameter(dbCmd, "EventType", DbType.String, eventType);
            db.AddInParameter(dbCmd, "Sender", DbType.String, notificationFrom);
            db.AddInParameter(dbCmd, "NotificationGroupID", DbType.Guid, notificationGroupID);
            db.ExecuteNonQuery(dbCmd);

            // The audit row is written only after the notification insert returns without
            // throwing. If this second call fails, the notification row from the first call stays
            // in place, because the two commands run independently.
            dbCmd = db.GetStoredProcCommand("Auditing_Insert");
            db.AddInParameter(dbCmd, "AuditEvent", DbType.Int16, 30);
            db.AddInParameter(dbCmd, "IsChangingData", DbType.Boolean, false);
            db.AddInParameter(dbCmd, "UserID", DbType.AnsiString, notificationFrom);
            db.AddInParameter(dbCmd, "TrackingNumber", DbType.Int32, trackingNumber);
            // SecurityElement.Escape replaces the XML special characters, so a recipient
            // containing quotes, ampersands or angle brackets cannot break out of the attribute
            // value or make the audit XML malformed. A null recipient is escaped to null and
            // concatenates as an empty attribute.
            db.AddInParameter(dbCmd, "AuditChanges", DbType.Xml,
                 @"<Changes><Change group=""Notification""><Notification recipient=""" + System.Security.SecurityElement.Escape(notificationTo) + @""" flag=""" + System.Security.SecurityElement.Escape(notificationFlag.ToString()) + @""" /></Change><Notes>Notification sent</Notes></Changes>");
            db.ExecuteNonQuery(dbCmd);
        } 

        /// <summary>
        /// Gets the notifications sent from the DB by user.
        /// </summary>
        /// <param name="byUserID">The user ID.</param>
        /// <param name="sinceDate">The since date.</param>
        /// <param name="isScreenOnly"></param>
        /// <returns></returns>
        public NotificationsDataSet.NotificationsSentUsersDataTable GetNotificationsSent(string byUserID, DateTime sinceDate, bool isScreenOnly)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            DbCommand dbCmd;
            // Both procedures take the same two parameters, so only the procedure name depends on
            // the flag.
            if (isScreenOnly)
                dbCmd = db.GetStoredProcCommand("NotificationHistory_GetScreenSentByUser");
            else
                dbCmd = db.GetStoredProcCommand("NotificationHistory_GetAllSentByUser");
            db.AddInParameter(dbCmd, "UserID", DbType.String, byUserID);
            db.AddInParameter(dbCmd, "NotifiedAfterDate", DbType.DateTime, sinceDate);
            NotificationsDataSet ds = new NotificationsDataSet();
            // The returned table still belongs to a new dataset built on each call, so results
            // from separate calls never share rows.
            db.LoadDataSet(dbCmd, ds, ds.NotificationsSentUsers.TableName);
            return ds.NotificationsSentUsers;
        }

        /// <summary>
        /// Determines if a notification has been sent to a group
        /// </summary>
        /// <param name="trackingNumber"></param>
        /// <param name="notifiedDateTime"></param>
        /// <returns></returns>
        public bool IsNotificationSentToGroup(int trackingNumber, DateTime notifiedDateTime)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            DbCommand dbCmd = db.GetStoredProcCommand("NotificationHistory_IsSentToGroup");
            db.AddInParameter(dbCmd, "TrackingNumber", DbType.Int32, trackingNumber);
            // DbType.Date drops the time portion, so the check matches by calendar day. Any time
            // on the same day, such as 09:15 or 17:40, gives the same result.
            db.AddInParameter(dbCmd, "NotifiedDateTime", DbType.Date, notifiedDateTime);
            // ExecuteScalar returns the first column of the first row. The cast throws if the
            // procedure returns no row, a DBNull or a non-int value, so a count of zero is the
            // only way to get false.
            if ((int)db.ExecuteScalar(dbCmd) == 0)
                return false;
            return true;
        }

        /// <summary>
        /// Gets the notifications sent to group.
        /// </summary>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="notifiedDateTime">The notified date time.</param>
        /// <returns></returns>
        public string[] GetNotificationsSentToGroup(int trackingNumber, DateTime notifiedDateTime)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            DbCommand dbCmd = db.GetStoredProcCommand("NotificationHistory_GetItemsSentToGroup");
            db.AddInParameter(dbCmd, "TrackingNumber", DbType.Int32, trackingNumber);
            // DbType.Date compares by day here, as in IsNotificationSentToGroup, so both methods
            // see the same set of groups.
            db.AddInParameter(dbCmd, "NotifiedDateTime", DbType.Date, notifiedDateTime);
            DataSet ds = db.ExecuteDataSet(dbCmd);
            // The list is sized to the row count, and no rows gives an empty array rather than
            // null.
            var toReturn = new System.Collections.Generic.List<string>(ds.Tables[0].Rows.Count);
            foreach (DataRow dr in ds.Tables[0].Rows)
                toReturn.Add(dr["SecGroupID"]?.ToString() + "^" + dr["GroupName"]?.ToString());
            return toReturn.ToArray();
        }

        /// <summary>
        /// Gets the notifications sent to group.
        /// </summary>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="notifiedDateTime">The notified date time.</param>
        /// <returns></returns>
        public NotificationsDataSet.NotificationsSentGroupDataTable GetNotificationSentByGroup(int trackingNumber, DateTime notifiedDateTime)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            DbCommand dbCmd = db.GetStoredProcCommand("NotificationHistory_GetItemsSentByGroup");
            db.AddInParameter(dbCmd, "TrackingNumber", DbType.Int32, trackingNumber);
            db.AddInParameter(dbCmd, "NotifiedDateTime", DbType.Date, notifiedDateTime);
            var ds = new NotificationsDataSet();
            db.LoadDataSet(dbCmd, ds, ds.NotificationsSentGroup.TableName);
            return ds.NotificationsSentGroup;
        }

        /// <summary>
        /// Gets the address book for a specified user 
        /// </summary>
        /// <param name="userID"></param>
        /// <returns></returns>
        public NotificationsDataSet.AddressBookDataTable GetAddressBook(string userID)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            var dbCmd = db.GetStoredProcCommand("GetNotificationListExpanded");
            db.AddInParameter(dbCmd, "UserID", DbType.AnsiString, userID);
            var ds = new NotificationsDataSet();
            db.LoadDataSet(dbCmd, ds, ds.AddressBook.TableName);
            return ds.AddressBook;
        }

        /// <summary>
        /// Gets the String representation of the notification history by group.
        /// </summary>
        /// <param name="notifiedDate">The notified date.</param>
        /// <param name="groupID">The group ID.</param>
        /// <returns></returns>
        public DataTable GetNotificationHistoryByGroup(DateTime notifiedDate, string groupID)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            var dbCmd = db.GetStoredProcCommand("NotificationHistory_GetHistoryByGroup");
            // Unlike the group-sent lookups, this parameter is DbType.DateTime, so the time
            // portion is passed to the procedure.
            db.AddInParameter(dbCmd, "NotifiedDateTime", DbType.DateTime, notifiedDate);
            db.AddInParameter(dbCmd, "GroupID", DbType.AnsiString, groupID);
            // Only the first result set is returned, and any further result sets from the
            // procedure are discarded.
            return db.ExecuteDataSet(dbCmd).Tables[0];
        }

        /// <summary>
        /// Gets the String representation of the notification history by the specified user
        /// </summary>
        /// <param name="notifiedDate">The notified date.</param>
        /// <param name="recipientID">The user ID.</param>
        /// <returns></returns>
        public DataTable GetNotificationHistoryByUser(DateTime notifiedDate, string recipientID)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            var dbCmd = db.GetStoredProcCommand("NotificationHistory_GetHistoryByUser");
            // Unlike the group-sent lookups, this parameter is DbType.DateTime, so the time
            // portion is passed to the procedure.
            db.AddInParameter(dbCmd, "NotifiedDateTime", DbType.DateTime, notifiedDate);
            db.AddInParameter(dbCmd, "UserID", DbType.AnsiString, recipientID);
            // Only the first result set is returned, and any further result sets from the
            // procedure are discarded.
            return db.ExecuteDataSet(dbCmd).Tables[0];
        }
        
        /// <summary>
        /// Retrieves a comment for a notification group
        /// </summary>
        /// <param name="notificationGroupID"></param>
        /// <returns></returns>
        public string GetNotificationComment(Guid notificationGroupID)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            var dbCmd = db.GetStoredProcCommand("NotificationDetails_Retrieve");
            db.AddInParameter(dbCmd, "NotificationGroupID", DbType.Guid, notificationGroupID);
            // Convert.ToString turns both null and DBNull into an empty string. The check below
            // then turns the empty string into null, so callers get null whether there is no
            // comment or an empty one.
            string result = Convert.ToString(db.ExecuteScalar(dbCmd));
            if (String.IsNullOrEmpty(result))
            {
                return null;
            }
            return result;
        }

        /// <summary>
        /// Inserts a comment into a notification group
        /// </summary>
        /// <param name="notificationGroupID"></param>
        /// <param name="messageBody"></param>
        public void InsertNotificationComment(Guid notificationGroupID, string messageBody)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(ConnectionString);
            var dbCmd = db.GetStoredProcCommand("NotificationDetails_Insert");
            db.AddInParameter(dbCmd, "NotificationGroupID", DbType.Guid, notificationGroupID);
            // The body is sent as AnsiString, so characters outside the database's code page may
            // not survive the round trip.
            db.AddInParameter(dbCmd, "MessageBody", DbType.AnsiString, messageBody);
            db.ExecuteNonQuery(dbCmd);
        }
        #endregion
    }
}
