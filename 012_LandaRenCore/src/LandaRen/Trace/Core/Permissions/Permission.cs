/*
 * Grants users or security groups access to one tracking number on the current server. The
 * transaction's application type is looked up once per call and passed down, because
 * PermissionDataAccess picks its SQL from it.
 */
#region

using System.Collections.ObjectModel;
using LandaRen.Core;
using LandaRen.Core.Servers;
using LandaRen.Core.Transactions;
using LandaRen.Trace.Core.Permissions.DataAccess;

#endregion

namespace LandaRen.Trace.Core.Permissions
{
    public class Permission
    {
        //PROPERTIES==============================================================================

        public Server CurrentServer { get; set; }

        //CONSTRUCTORS============================================================================
        public Permission(Server currentServer)
        {
            CurrentServer = currentServer;
        }

        //METHODS=================================================================================

        #region METHODS: PUBLIC

        public void EnsurePermissions(Collection<string> usersGroups, int trackingNumber)
        {
            var t = new Transaction(CurrentServer);
            ApplicationEnum app = t.GetTransactionType(trackingNumber);

            var d = new PermissionDataAccess(CurrentServer.VoicertDb);
            foreach (string user in usersGroups)
            {
                // Entries look like "R|jdoe" for a user, and any other leading character means a
                // group; "R|jdoe" gives type 'R' and value "jdoe". An empty entry throws here, and
                // Replace removes every occurrence of the prefix, not only the leading one.
                char type = user[0];
                string value = user.Replace(string.Format("{0}|", type), string.Empty);

                if (type == 'R')
                    d.EnsurePermissionUser(value, trackingNumber, app, CurrentServer.ServerID);
                else
                    d.EnsurePermissionGroup(value, trackingNumber, app);
            }
        }

        /// <summary>
        /// Skips the prefix parsing and always treats userID as a user, never a group.
        /// </summary>
        public void EnsurePermissions(string userID, int trackingNumber)
        {
            var t = new Transaction(CurrentServer);
            ApplicationEnum app = t.GetTransactionType(trackingNumber);

            var d = new PermissionDataAccess(CurrentServer.VoicertDb);
            d.EnsurePermissionUser(userID, trackingNumber, app, CurrentServer.ServerID);
        }

        #endregion
    }
}
