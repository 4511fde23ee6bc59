using System;
using System.Collections.Generic;
using LandaRen.Core.Archive.DataAccess;
using LandaRen.Core.Transactions;

namespace LandaRen.Core.Archive
{
    /// <summary>
    /// This class represents a definition of an archive profile. Profile are assigned per service team and define
    /// the root directory for archive process as well as the age threshold requirement for archiving transaction files.
    /// </summary>
    public class ArchiveProfile
    {
        /// <summary>
        /// A new profile starts with ProfileID 0, so SaveProfile inserts it unless a stored profile
        /// already has ID 0.
        /// </summary>
        public ArchiveProfile()
        {
            ProfileID = 0;
        }

        /// <summary>
        /// Gets or sets the profile ID. This must match the ProfileID property in the DataTable being used.
        /// </summary>
        public int ProfileID { get; set; }

        /// <summary>
        /// Gets or sets the profile team.
        /// </summary>
        public string ProfileTeam { get; set; }

        /// <summary>
        /// Gets or sets the root directory where files are stored.
        /// </summary>
        public string RootDirectory { get; set; }

        /// <summary>
        /// Gets or sets the age threshold.
        /// </summary>
        public int AgeThreshold { get; set; }

        /// <summary>
        /// LoadProfileFromRow never fills LastUpdated or UpdatedBy, and SaveProfile does not read
        /// them; it takes updatedBy as a parameter.
        /// </summary>
        public DateTime LastUpdated { get; set; }

        public string UpdatedBy { get; set; }
        
       /// <summary>
       /// Update or insert is chosen by ProfileID alone. An insert does not write the new ID back,
       /// so ProfileID keeps its old value.
       /// </summary>
       public void SaveProfile(string updatedBy, string connectionString)
        {
            if (ArchiveDataAccess.ProfileExists(this.ProfileID, connectionString))
            {
                ArchiveDataAccess.UpdateProfile(this.ProfileID, this.ProfileTeam, this.RootDirectory, this.AgeThreshold,updatedBy, connectionString);
            }
            else
            {
                ArchiveDataAccess.InsertNewProfile(this.ProfileTeam, this.RootDirectory, this.AgeThreshold, updatedBy, connectionString);
            }
        }

        public static List<ArchiveProfile> GetAllProfiles(string connectionString)
        {
            var returnValue = new List<ArchiveProfile>();
            ArchiveDataSet.ArchiveProfilesDataTable recordSet = ArchiveDataAccess.GetAllProfiles(connectionString);

            // A null table gives an empty list, never null.
            if (recordSet != null)
            {
                foreach (ArchiveDataSet.ArchiveProfilesRow record in recordSet)
                {
                    ArchiveProfile recordProfile = LoadProfileFromRow(record);
                    if (recordProfile != null)
                    {
                        returnValue.Add(recordProfile);
                    }
                }
            }
            return returnValue;
        }

        public static ArchiveProfile GetProfileForTeam(string teamId, string connectionString)
        {
            // Falls back to General only when teamId is not General (case-insensitive). The result
            // is null if neither profile exists. A null teamId with no match throws at ToUpper.
            var returnValue = LoadProfileFromRow(ArchiveDataAccess.GetProfileForTeam(teamId, connectionString));
            //If the specific profile doesnt exist, and the requested team ID is not 'General', get the General profile.
            if ((returnValue == null)&&(teamId.ToUpper() != "GENERAL")) return GetGeneralProfile(connectionString);

            return returnValue;
        }

        private static ArchiveProfile GetGeneralProfile(string connectionString)
        {
            return LoadProfileFromRow(ArchiveDataAccess.GetProfileForTeam("General",connectionString));
        }

        /// <summary>
        /// The team is resolved first, so a transaction whose team has no profile gets the General
        /// one.
        /// </summary>
        public static ArchiveProfile GetProfileForTransaction(int trackingNumber, string connectionString)
        {
            return GetProfileForTeam(Transaction.GetTransactionTeam(trackingNumber, connectionString), connectionString);
        }

        public static bool ProfileExists(int profileId, string connectionString)
        {
            return ArchiveDataAccess.ProfileExists(profileId, connectionString);
        }

        public static bool ProfileExistsForTeam(string teamId, string connectionString)
        {
            return ArchiveDataAccess.ProfileExistsForTeam(teamId, connectionString);
        }

        /// <summary>
        /// A null row returns null, which callers treat as not found.
        /// </summary>
        private static ArchiveProfile LoadProfileFromRow(ArchiveDataSet.ArchiveProfilesRow row)
        {
            if (row == null) return null;

            return new ArchiveProfile
                   {
                       ProfileID = row.ProfileID,
                       ProfileTeam = row.ProfileTeam,
                       RootDirectory = row.RootDirectory,
                       AgeThreshold = row.AgeThreshold
                   };
        }
    }
}
