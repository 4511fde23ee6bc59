/*
 * Serializable node for a notification recipient, holding user, item, security-group and home-team
 * strings. GroupUsers nests further items of the same type, so a group entry can carry its member
 * entries.
 */
using System;
using System.Collections.Generic;

namespace LandaRen.TraceVoice.Lib.ServiceObjects
{
    [Serializable]
    public class NotificationItem
    {
        public string UserID;
        public string ItemName;
        public string SecGroupID;
        public string HomeTeamID;
        public string HomeTeamDescription;
        /// <summary>
        /// Stays null after the parameterless constructor; only the five-argument constructor
        /// creates an empty list, so check for null before adding.
        /// </summary>
        public List<NotificationItem> GroupUsers;

        /// <summary>
        /// Leaves every field null, GroupUsers included.
        /// </summary>
        public NotificationItem() { }

        public NotificationItem(string userID, string itemName, string secGroupID, string homeTeamID, string homeTeamDescription)
        {
            UserID = userID;
            ItemName = itemName;
            SecGroupID = secGroupID;
            HomeTeamID = homeTeamID;
            HomeTeamDescription = homeTeamDescription;
            GroupUsers = new List<NotificationItem>();
        }
    }
}
