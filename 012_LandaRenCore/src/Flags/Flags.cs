/*
 * Reads and writes flags for one server. Each method builds a new FlagDataAccess from the
 * VoicertDb of CurrentServer, passes its arguments straight through, and returns whatever that
 * call returns. The methods share no state apart from CurrentServer. Pointing that property at
 * another server therefore redirects every later call to that server's database. Lookups return
 * typed FlagDataSet tables: UserHDTFlags rows for per-user flags, and ApplicationFlags rows for
 * flags held by a user, team, department or hospital.
 */
using System;
using System.Linq;

using LandaRen.Core.Flags.DataAccess;
using LandaRen.Core.Servers;

namespace LandaRen.Core.Flags
{
    public class Flags
    {
        /// <summary>
        /// This is read at the start of every method rather than captured once, so it must be
        /// non-null before any call. The public setter can swap it after construction.
        /// </summary>
        public Server CurrentServer { get; set; }

        public Flags(Server curServer)
        {
            this.CurrentServer = curServer;
        }

        public void InsertUserSpecificFlag(string userID, string flagName, string flagValue1, string flagValue2, string flagValue3)
        {
            // Each method creates its own FlagDataAccess, so calls share nothing but the server
            // they read from.
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            flagData.InsertUserSpecificFlag(userID, flagName, flagValue1, flagValue2, flagValue3);
        }

        public void UpdateUserSpecificFlag(string userID, string flagName, string flagValue1, string flagValue2, string flagValue3)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            flagData.UpdateUserSpecificFlag(userID, flagName, flagValue1, flagValue2, flagValue3);
        }

        /// <summary>
        /// Returns every UserHDTFlags row for the user, while GetUserFlag below narrows the same
        /// table type to one flag name.
        /// </summary>
        public FlagDataSet.UserHDTFlagsDataTable GetAllUserHDTFlags(string userID)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            return flagData.GetAllHDTFlagsForUser(userID);
        }

        public FlagDataSet.UserHDTFlagsDataTable GetUserFlag(string userID, string flagName)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            return flagData.RetrieveUserFlag(userID, flagName);
        }

        /// <summary>
        /// The user, team, department and hospital IDs all go to the eight-argument
        /// InsertUserSpecificFlag overload. The five-argument form above carries the user ID alone.
        /// </summary>
        public void InsertFlag(string userID, string teamID, string departmentID, string hospitalID, string flagName, string flagValue1, string flagValue2, string flagValue3)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            flagData.InsertUserSpecificFlag(userID, teamID, departmentID, hospitalID, flagName, flagValue1, flagValue2, flagValue3);
        }

        /// <summary>
        /// The user and team lookups below filter by one owner each, GetFlagsByFlagName filters by
        /// name across all owners, and GetAllFlags applies no filter.
        /// </summary>
        public FlagDataSet.ApplicationFlagsDataTable GetFlagsAssignedDirectlyToUser(string userID)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            return flagData.GetFlagsAssignedDirectlyToUser(userID);
        }

        public FlagDataSet.ApplicationFlagsDataTable GetFlagsAssignedDirectlyToTeam(string teamID)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            return flagData.GetFlagsAssignedDirectlyToTeam(teamID);
        }

        public FlagDataSet.ApplicationFlagsDataTable GetFlagsByFlagName(string flagName)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            return flagData.GetFlagsByFlagName(flagName);
        }

        public FlagDataSet.ApplicationFlagsDataTable GetAllFlags()
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            return flagData.GetAllFlags();
        }

        /// <summary>
        /// Delete the flag association from the current location
        /// </summary>
        public void Delete(string flag, string userID, string teamID, string departmentID, string hospitalID)
        {
            // The flag name comes first, then user, team, department and hospital IDs, the same
            // order Update uses below before its three values.
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            flagData.Delete(flag, userID, teamID, departmentID, hospitalID);
        }

        /// <summary>
        /// Update the flag association with new values
        /// </summary>
        public void Update(string flag, string userID, string teamID, string departmentID, string hospitalID, string value1, string value2, string value3)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            flagData.Update(flag, userID, teamID, departmentID, hospitalID, value1, value2, value3);
        }

        /// <summary>
        /// Copy all the flags for a specific user
        /// </summary>
        public void CopyUserFlags(string fromUserID, string toUserID)
        {
            FlagDataAccess flagData = new FlagDataAccess(this.CurrentServer.VoicertDb);
            // Argument order sets the direction: flags are read from fromUserID and written to
            // toUserID, so swapping them copies the other way.
            flagData.CopyUserFlags(fromUserID, toUserID);
        }
    }
}
