namespace LandaRen.Core.Notifications
{
    using System;
    using System.Collections.ObjectModel;
    using System.Data;
    using System.Linq;
    using Microsoft.Practices.EnterpriseLibrary.Data;
    using Servers;
    using Teams;
    using Transactions;
    using Utilities;

    /// <summary>
    /// This class contains the procedures for internal and external notifications in an LP transaction
    /// </summary>
    public class Notification
    {
        #region Properties

        /// <summary>
        /// Gets or sets the current server.
        /// </summary>
        /// <value>The current server.</value>
        public Server CurrentServer { get; set; }

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Notification"></see> class.
        /// </summary>
        /// <param name="curServer">The current <paramref name="server" /></param>
        public Notification(Server curServer)
        {
            CurrentServer = curServer;
        }

        #endregion Constructors

        #region Is in Trusted Domain

        /// <summary>
        /// Determines whether the specified e-mail address is within a trusted address.
        /// </summary>
        /// <param name="address">E-mail address to check against the trusted domain list.</param>
        /// <returns>
        /// <see langword="True"/> if the address parameter is within a known trusted domain;
        /// <see langword="false"/> if the e-mail address entered is invalid or not trusted.
        /// </returns>
        public bool IsInTrustedDomain(string address)
        {
            string[] addressArray = address.Split("@".ToCharArray());

            // An address with no '@' has no domain, so it is treated as not trusted without a
            // database call.
            if (addressArray.Length < 2)
            {
                return false;
            }

            DataAccess.NotificationDataAccess notificationDataAccess = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);

            return notificationDataAccess.IsInTrustedDomain(addressArray[1]);
        }

        #endregion Is in Trusted Domain

        #region GetPeopleToNotify

        /// <summary>
        /// Gets the recipient list for the specified user ID.
        /// </summary>
        /// <param name="rhaID">User ID to retrieve the notification lists from.</param>
        /// <returns>DataTable of notification recipients.</returns>
        public DataAccess.NotificationsDataSet GetPeopleToNotify(string rhaID)
        {
            // Both null and empty IDs are rejected, even though the exception type names only
            // null.
            if (string.IsNullOrEmpty(rhaID))
            {
                throw new ArgumentNullException("rhaID", "User ID is empty");
            }

            DataAccess.NotificationsDataSet notificationsRecipients = new DataAccess.NotificationsDataSet();
            DataAccess.NotificationDataAccess notification = new DataAccess.NotificationDataAccess(this.CurrentServer.VoicertDb);

            // The data layer fills the dataset passed by reference. A fresh dataset is used each
            // time, so results from earlier calls never mix in.
            notification.GetListOfPeopleToNotify(rhaID, ref notificationsRecipients);

            return notificationsRecipients;
        }

        #endregion GetPeopleToNotify

        #region GetAddressBook

        /// <summary>
        /// Gets the address book.
        /// </summary>
        /// <param name="userID">The user ID.</param>
        /// <returns></returns>
        public DataAccess.NotificationsDataSet.AddressBookDataTable GetAddressBook(string userID)
        {
            DataAccess.NotificationDataAccess data = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);

            return data.GetAddressBook(userID);
        }

        #endregion GetAddressBook

        #region Get Notification History

        /// <summary>
        /// Retrieves the history of notifications for a specified transaction number.
        /// </summary>
        /// <param name="trackingNumber">Transaction number to retrieve notification history for.</param>
        /// <returns>DataTable of notification history events.</returns>
        public DataAccess.NotificationsDataSet.NotificationHistoryDataTable GetNotificationHistory(int trackingNumber)
        {
            // Tracking numbers start at 1, so zero and negative values are rejected before any
            // database call.
            if (trackingNumber < 1)
            {
                throw new ArgumentException("Tracking number must be a positive integer");
            }

            DataAccess.NotificationDataAccess notification = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);
            var notificationHistory = notification.GetNotificationHistoryEvents(trackingNumber);

            // Filter group names
            if (notificationHistory.Rows.Count == 0)
            {
                // When there are no rows, the table from the data layer is returned as it is, not
                // a copy.
                return notificationHistory;
            }

            // Takes the group rows from the table. Their tracking number and time are the keys
            // used below to drop the member rows sent in the same event.
            var groupHistory = notificationHistory.Select("IsGroup = 1").OfType<DataAccess.NotificationsDataSet.NotificationHistoryRow>().ToArray();

            if (groupHistory.Length == 0)
            {
                // Without group rows nothing collapses, so the original table is returned
                // unsorted.
                return notificationHistory;
            }

            var groupsNotification = new System.Collections.Generic.List<GroupNotificationCriteria>(groupHistory.Length);

            foreach (var item in groupHistory)
            {
                GroupNotificationCriteria criteria = new GroupNotificationCriteria() { NotifiedDateTime = item.NotifiedDateTime, TrackingNumber = item.TrackNo };
                groupsNotification.Add(criteria);
            }

            DataAccess.NotificationsDataSet.NotificationHistoryDataTable newTable = new DataAccess.NotificationsDataSet.NotificationHistoryDataTable();

            foreach (DataAccess.NotificationsDataSet.NotificationHistoryRow row in notificationHistory)
            {
                var localRow = row;

                // Each row is kept unless it shares TrackNo and NotifiedDateTime with a group row
                // and is not itself a group row. So a group notice and the individual notices sent
                // at the same moment collapse into the one group row. For example, a group row
                // (TrackNo 42, 10:15) and three member rows (42, 10:15) come out as one row, while
                // a member row at (42, 10:16) is kept.
                if (groupsNotification.Where(item => item.TrackingNumber == localRow.TrackNo && item.NotifiedDateTime == localRow.NotifiedDateTime).Count() == 0)
                {
                    DataAccess.NotificationsDataSet.NotificationHistoryRow newRow = newTable.NewNotificationHistoryRow();

                    // Copies every column value, so the new table gets the same columns without
                    // sharing rows with the source table.
                    newRow.ItemArray = localRow.ItemArray;
                    newTable.AddNotificationHistoryRow(newRow);
                }
                else if (localRow.IsGroup)
                {
                    DataAccess.NotificationsDataSet.NotificationHistoryRow newRow = newTable.NewNotificationHistoryRow();

                    newRow.ItemArray = localRow.ItemArray;
                    newTable.AddNotificationHistoryRow(newRow);
                }
            }

            // Only the default view is sorted. The rows in the returned table stay in their
            // original order, so callers must read DefaultView to see the newest first.
            newTable.DefaultView.Sort = "NotifiedDateTime DESC";

            return newTable;
        }

        /// <summary>
        /// Gets the notification history detail.
        /// </summary>
        /// <param name="notifiedDate">The notified date.</param>
        /// <param name="recipientID">The recipient ID.</param>
        /// <param name="isGroup">If set to <c>true</c> [is group].</param>
        /// <returns>DataTable of recipients.</returns>
        public DataTable GetNotificationHistoryDetail(DateTime notifiedDate, string recipientID, bool isGroup)
        {
            DataAccess.NotificationDataAccess notification = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);

            // Individual and group recipients are looked up by separate queries. recipientID must
            // be a user ID or a group ID to match isGroup.
            if (!isGroup)
            {
                return notification.GetNotificationHistoryByUser(notifiedDate, recipientID);
            }
            else
            {
                return notification.GetNotificationHistoryByGroup(notifiedDate, recipientID);
            }
        }

        #endregion Get Notification History

        #region Insert Notification

        /// <summary>
        /// Inserts a new notification event.
        /// </summary>
        /// <param name="actionKey">Action key for this particular notification event.</param>
        /// <param name="notificationTo">User ID notification is being sent to.</param>
        /// <param name="notificationFrom">User ID notification is being sent by.</param>
        /// <param name="notificationFlag">Flag for Notification Link Type: I = IEUA, P = Affected Pool, G = Agriculture, T = Team, U = User</param>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="eventType">String Name of Notification Event Specific to the Tracking Number.</param>
        /// <param name="notificationMessage">The notification message.</param>
        /// <exception cref="ArgumentException">When the tracking number is less than one.</exception>
        public void Insert(Guid actionKey, string notificationTo, string notificationFrom, char notificationFlag, int trackingNumber, string eventType, string notificationMessage)
        {
            // Checked before a group ID is made or anything is written, so a bad number never
            // leaves a partial record.
            if (trackingNumber < 1)
            {
                throw new ArgumentException("Tracking number must be a positive integer");
            }

            // A new group ID for each call links this notification row to its optional message row
            // in InsertNotificationComment.
            Guid notificationGroupID = Comb.NewComb();

            DataAccess.NotificationDataAccess notification = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);
            notification.Insert(actionKey, notificationTo, notificationFrom, notificationFlag, trackingNumber, eventType, notificationGroupID);

            // A message row is written only when there is text. Without it, the notification has
            // no comment under this group ID.
            if (!string.IsNullOrEmpty(notificationMessage))
            {
                InsertNotificationComment(notificationGroupID, notificationMessage);
            }
        }

        /// <summary>
        /// Gets the notification comment.
        /// </summary>
        /// <param name="notificationGroupID">The notification group ID.</param>
        /// <returns></returns>
        public string GetNotificationComment(Guid notificationGroupID)
        {
            var d = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);

            return d.GetNotificationComment(notificationGroupID);
        }

        /// <summary>
        /// Inserts the notification comment.
        /// </summary>
        /// <param name="notificationGroupID">The notification group ID.</param>
        /// <param name="messageBody">The message body.</param>
        public void InsertNotificationComment(Guid notificationGroupID, string messageBody)
        {
            DataAccess.NotificationDataAccess d = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);

            d.InsertNotificationComment(notificationGroupID, messageBody);
        }

        /// <summary>
        /// Inserts the notification comment.
        /// </summary>
        /// <param name="notificationGroupID">The notification group ID.</param>
        /// <param name="messageBody">The message body.</param>
        /// <param name="connectionString">The connection string.</param>
        public static void InsertNotificationComment(Guid notificationGroupID, string messageBody, string connectionString)
        {
            DataAccess.NotificationDataAccess d = new DataAccess.NotificationDataAccess(connectionString);

            d.InsertNotificationComment(notificationGroupID, messageBody);
        }

        /// <summary>
        /// Inserts a notification with its message for each entry of the notify list.
        /// </summary>
        /// <param name="notifyList">The notify list.</param>
        /// <param name="notificationFrom">The notification from.</param>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="eventType">Type of the event.</param>
        /// <param name="notificationMessage">The notification message.</param>
        public void Insert2(Collection<string> notifyList, string notificationFrom, int trackingNumber, string eventType, string notificationMessage)
        {
            foreach (string item in notifyList)
            {
                // Each entry has the form "<flag>|<recipient>". For example, "U|jdoe" gives the
                // flag 'U' and the recipient "jdoe". An empty entry throws because index 0 does
                // not exist.
                char notificationFlag = item[0];
                // Replace removes every "<flag>|" in the entry, not only the prefix. For example,
                // "T|T|x" gives "x".
                string notificationTo = item.Replace(notificationFlag.ToString() + "|", string.Empty);

                // Each recipient gets its own action key and, through Insert, its own group ID. So
                // the message is stored once per recipient.
                Insert(Comb.NewComb(), notificationTo, notificationFrom, notificationFlag, trackingNumber, eventType, notificationMessage);
            }
        }

        #endregion Insert Notification

        /// <summary>
        /// Inserts the notification.
        /// </summary>
        /// <param name="notifyList">The notify list.</param>
        /// <param name="notificationFrom">The notification from.</param>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="eventType">Type of the event.</param>
        /// <param name="connectionString">The connection string.</param>
        public static void InsertNotification(Collection<string> notifyList, string notificationFrom, int trackingNumber, string eventType, string connectionString)
        {
            foreach (string item in notifyList)
            {
                char notificationFlag = item[0];
                string notificationTo = item.Replace(notificationFlag.ToString() + "|", string.Empty);

                InsertNotificationWithKey(Comb.NewComb(), notificationTo, notificationFrom, notificationFlag, trackingNumber, eventType, connectionString);
            }
        }

        /// <summary>
        /// Inserts the notification.
        /// </summary>
        /// <param name="notifyList">The notify list.</param>
        /// <param name="notificationFrom">The notification from.</param>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="eventType">Type of the event.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="notificationGroupID">The notification group ID that pairs notification and message.</param>
        public static void InsertNotification(Collection<string> notifyList, string notificationFrom, int trackingNumber, string eventType, string connectionString, Guid notificationGroupID)
        {
            foreach (string item in notifyList)
            {
                char notificationFlag = item[0];
                string notificationTo = item.Replace(notificationFlag.ToString() + "|", string.Empty);

                // Every recipient gets the same notificationGroupID, so they all share one
                // message. Each still gets its own action key.
                InsertNotificationWithKey(Comb.NewComb(), notificationTo, notificationFrom, notificationFlag, trackingNumber, eventType, connectionString, notificationGroupID);
            }
        }

        /// <summary>
        /// Inserts the notification.
        /// </summary>
        /// <param name="actionKey">The action key.</param>
        /// <param name="notificationTo">The notification to.</param>
        /// <param name="notificationFrom">The notification from.</param>
        /// <param name="notificationFlag">The notification flag.</param>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="eventType">Type of the event.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <exception cref="ArgumentException">Tracking number must be a positive integer</exception>
        public static void InsertNotificationWithKey(Guid actionKey, string notificationTo, string notificationFrom, char notificationFlag, int trackingNumber, string eventType, string connectionString)
        {
            if (trackingNumber < 1)
            {
                throw new ArgumentException("Tracking number must be a positive integer");
            }

            // This group ID is made here and never returned. No message can be linked to it later,
            // so use the overload that takes a group ID when a message is needed.
            Guid notificationGroupID = Comb.NewComb();

            DataAccess.NotificationDataAccess notification = new DataAccess.NotificationDataAccess(connectionString);
            notification.Insert(actionKey, notificationTo, notificationFrom, notificationFlag, trackingNumber, eventType, notificationGroupID);
        }

        /// <summary>
        /// Inserts the notification.
        /// </summary>
        /// <param name="actionKey">The action key.</param>
        /// <param name="notificationTo">The notification to.</param>
        /// <param name="notificationFrom">The notification from.</param>
        /// <param name="notificationFlag">The notification flag.</param>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="eventType">Type of the event.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="notificationGroupID">The notification group ID.</param>
        /// <exception cref="ArgumentException">Tracking number must be a positive integer</exception>
        public static void InsertNotificationWithKey(Guid actionKey, string notificationTo, string notificationFrom, char notificationFlag, int trackingNumber, string eventType, string connectionString, Guid notificationGroupID)
        {
            // The same check as the other overloads. Here the caller supplies the group ID, so
            // several inserts can share one message.
            if (trackingNumber < 1)
            {
                throw new ArgumentException("Tracking number must be a positive integer");
            }

            DataAccess.NotificationDataAccess notification = new DataAccess.NotificationDataAccess(connectionString);
            notification.Insert(actionKey, notificationTo, notificationFrom, notificationFlag, trackingNumber, eventType, notificationGroupID);
        }

        #region Get notifications sent

        /// <summary>
        /// Determines whether [is notification sent to group] [the specified tracking number].
        /// </summary>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="notifiedDateTime">The notified date time.</param>
        /// <returns>
        /// 	<c>true</c> if [is notification sent to group] [the specified tracking number]; otherwise, <c>false</c>.
        /// </returns>
        public bool IsNotificationSentToGroup(int trackingNumber, DateTime notifiedDateTime)
        {
            DataAccess.NotificationDataAccess data = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);

            return data.IsNotificationSentToGroup(trackingNumber, notifiedDateTime);
        }

        /// <summary>
        /// Gets the notifications sent to group.
        /// </summary>
        /// <param name="trackingNumber">The tracking number.</param>
        /// <param name="notifiedDateTime">The notified date time.</param>
        /// <returns></returns>
        public string[] GetNotificationsSentToGroup(int trackingNumber, DateTime notifiedDateTime)
        {
            DataAccess.NotificationDataAccess data = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);

            return data.GetNotificationsSentToGroup(trackingNumber, notifiedDateTime);
        }

        /// <summary>
        /// Gets the notifications sent.
        /// </summary>
        /// <param name="byUserID">The by user ID.</param>
        /// <param name="sinceDate">The since date.</param>
        /// <param name="isSent">If set to <c>true</c> [is sent].</param>
        /// <returns></returns>
        public DataAccess.NotificationsDataSet.NotificationMailboxDataTable GetNotificationsSent(string byUserID, DateTime sinceDate, bool isSent)
        {
            // Builds the mailbox view from the combined user-and-group rows. An empty result gives
            // an empty table, not null.
            DataAccess.NotificationsDataSet.NotificationsSentWithGroupsDataTable notificationsSent = GetNotificationsSent(byUserID, sinceDate);

            if (notificationsSent.Count == 0)
            {
                return new DataAccess.NotificationsDataSet.NotificationMailboxDataTable();
            }

            DataAccess.NotificationsDataSet.NotificationMailboxDataTable mailboxTable = new DataAccess.NotificationsDataSet.NotificationMailboxDataTable();
            // One Team and one Transaction helper serve every row in the loop.
            Team team = new Team(CurrentServer);
            Transaction trans = new Transaction(CurrentServer);

            foreach (DataAccess.NotificationsDataSet.NotificationsSentWithGroupsRow row in notificationsSent)
            {
                DataAccess.NotificationsDataSet.NotificationMailboxRow mailRow = mailboxTable.NewNotificationMailboxRow();

                mailRow.NotificationHistoryID = row.NotificationHistoryID;
                mailRow.NotifiedDateTime = row.NotifiedDateTime;
                // NotifiedDate is the day part only, so rows can be grouped by day while
                // NotifiedDateTime keeps the exact time.
                mailRow.NotifiedDate = DateUtilities.GetStartOfDay(row.NotifiedDateTime);
                mailRow.FirstName = row.IsFirstNameNull() ? null : row.FirstName;
                mailRow.LastName = row.IsLastNameNull() ? null : row.LastName;
                // A notice counts as viewed exactly when the Viewed timestamp is not null.
                // ViewedDateTime is set only in that case, which avoids reading a null column.
                mailRow.IsViewed = row.IsViewedNull() ? false : true;
                if (!row.IsNotificationGroupIDNull())
                {
                    mailRow.NotificationGroupID = row.NotificationGroupID;
                }

                if (mailRow.IsViewed)
                {
                    mailRow.ViewedDateTime = row.Viewed;
                }

                // Rows built here always go to the Sent mailbox.
                mailRow.MailboxType = (int)NotificationMailboxEnum.Sent;
                // A row counts as a group only when both IsGroup is set and GroupName is present.
                // A group row with no name is treated as an individual one.
                mailRow.IsGroup = row.IsGroupNameNull() || !row.IsGroup ? false : true;
                mailRow.GroupName = row.IsGroupNameNull() ? null : row.GroupName;
                mailRow.TrackingNumber = row.TrackNo;

                // Team details exist only for individual recipients. Group rows leave UserID and
                // TeamID unset.
                if (!mailRow.IsGroup)
                {
                    mailRow.UserID = row.UserID;
                    // The team is looked up once per row, so a user who appears many times is
                    // queried each time.
                    mailRow.TeamID = team.GetHomeTeamIDForUser(row.UserID);
                    mailRow.TeamDescription = team.GetTeamDescription(mailRow.TeamID);
                }

                // The transaction type is looked up for every row, even when several rows share a
                // tracking number.
                var tranType = trans.GetTransactionType(row.TrackNo);

                mailRow.ApplicationID = (int)tranType;
                mailRow.ApplicationName = LandaRen.Core.Transactions.Transaction.GetTransactionTypeName(tranType);
                // Sent-mail rows are never marked as received by a group.
                mailRow.IsGroupRecipientOfNote = false;
                mailRow.Message = row.IsMessageNull() ? null : row.Message;

                mailboxTable.AddNotificationMailboxRow(mailRow);
            }

            return mailboxTable;
        }

        /// <summary>
        /// Gets the notifications sent.
        /// </summary>
        /// <param name="byUserID">The user ID.</param>
        /// <param name="sinceDate">The since date.</param>
        /// <returns></returns>
        public DataAccess.NotificationsDataSet.NotificationsSentWithGroupsDataTable GetNotificationsSent(string byUserID, DateTime sinceDate)
        {
            DataAccess.NotificationsDataSet.NotificationsSentWithGroupsDataTable notificationsSent = new DataAccess.NotificationsDataSet.NotificationsSentWithGroupsDataTable();
            DataAccess.NotificationDataAccess notification = new DataAccess.NotificationDataAccess(CurrentServer.VoicertDb);
            DataAccess.NotificationsDataSet.NotificationsSentUsersDataTable notificationsSentTable;

            // The true argument is passed to the data layer as given. The rows come back one per
            // recipient and are regrouped by event below.
            notificationsSentTable = notification.GetNotificationsSent(byUserID, sinceDate, true);

            // Keeps only the distinct (TrackNo, NotifiedDateTime) pairs. Each pair is one send
            // event, however many recipient rows it has.
            foreach (DataRow eventRow in notificationsSentTable.DefaultView.ToTable(true, new string[] { "TrackNo", "NotifiedDateTime" }).Rows)
            {
                var trackingNumber = (int)eventRow["TrackNo"];
                var notifiedDateTime = (DateTime)eventRow["NotifiedDateTime"];

                if (notification.IsNotificationSentToGroup(trackingNumber, notifiedDateTime))
                {
                    // A group event becomes one row, built from the first row of the group lookup.
                    // This call expects at least one row whenever IsNotificationSentToGroup
                    // returned true.
                    DataAccess.NotificationsDataSet.NotificationsSentGroupRow groupRow = (DataAccess.NotificationsDataSet.NotificationsSentGroupRow)notification.GetNotificationSentByGroup(trackingNumber, notifiedDateTime).Rows[0];
                    DataAccess.NotificationsDataSet.NotificationsSentWithGroupsRow withGroupRow = notificationsSent.NewNotificationsSentWithGroupsRow();

                    withGroupRow.Action = groupRow.Action;
                    withGroupRow.EventType = groupRow.EventType;
                    withGroupRow.GroupName = groupRow.GroupName;
                    withGroupRow.IsGroup = true;
                    withGroupRow.NotificationHistoryID = groupRow.NotificationHistoryID;
                    withGroupRow.NotifiedDateTime = groupRow.NotifiedDateTime;
                    withGroupRow.TrackNo = groupRow.TrackNo;
                    withGroupRow.Message = groupRow.IsMessageNull() ? null : groupRow.Message;

                    if (!groupRow.IsNotificationGroupIDNull())
                    {
                        withGroupRow.NotificationGroupID = groupRow.NotificationGroupID;
                    }

                    if (groupRow.IsViewedNull())
                    {
                        // Viewed is cleared or copied explicitly because reading a null typed
                        // column throws. A null value means the notice has not been viewed.
                        withGroupRow.SetViewedNull();
                    }
                    else
                    {
                        withGroupRow.Viewed = groupRow.Viewed;
                    }

                    notificationsSent.AddNotificationsSentWithGroupsRow(withGroupRow);
                }
                else
                {
                    // A non-group event keeps one row per recipient that has the same tracking
                    // number and time.
                    var tempTable = notificationsSentTable.Where(item => item.TrackNo == trackingNumber && item.NotifiedDateTime == notifiedDateTime);

                    foreach (DataAccess.NotificationsDataSet.NotificationsSentUsersRow userRow in tempTable)
                    {
                        DataAccess.NotificationsDataSet.NotificationsSentWithGroupsRow withGroupRow = notificationsSent.NewNotificationsSentWithGroupsRow();

                        withGroupRow.Action = userRow.Action;
                        withGroupRow.EventType = userRow.EventType;
                        withGroupRow.FirstName = userRow.FirstName;
                        withGroupRow.IsGroup = false;
                        withGroupRow.LastName = userRow.LastName;
                        withGroupRow.NotificationHistoryID = userRow.NotificationHistoryID;
                        withGroupRow.NotifiedDateTime = userRow.NotifiedDateTime;
                        withGroupRow.TrackNo = userRow.TrackNo;
                        withGroupRow.UserID = userRow.UserID;
                        withGroupRow.Message = userRow.IsMessageNull() ? null : userRow.Message;

                        if (!userRow.IsNotificationGroupIDNull())
                        {
                            withGroupRow.NotificationGroupID = userRow.NotificationGroupID;
                        }

                        if (userRow.IsViewedNull())
                        {
                            withGroupRow.SetViewedNull();
                        }
                        else
                        {
                            withGroupRow.Viewed = userRow.Viewed;
                        }

                        notificationsSent.AddNotificationsSentWithGroupsRow(withGroupRow);
                    }
                }
            }

            // As in the history view, only DefaultView is sorted, with the newest first.
            notificationsSent.DefaultView.Sort = "NotifiedDateTime DESC";

            return notificationsSent;
        }

        #endregion Get notifications sent
    }
}
