using System.Collections.Generic;
using LandaRen.Core.Audio.DataAccess;

namespace LandaRen.Core.Audio
{
    /// <summary>
    /// Row shape returned by the profile stored procedures; Dapper fills these properties by column
    /// name, so renaming one needs a matching column name.
    /// </summary>
    public class AudioInterfaceProfile
    {
        /// <summary>
        /// Gets or sets a unique idenitifier for this profile (this is the DB entity's primary key)
        /// </summary>
        public int ProfileID { get; set; }
        /// <summary>
        /// Gets or sets a friendly identifier (or name) for this profile
        /// </summary>
        public string ProfileName { get; set; }
        /// <summary>
        /// Gets or sets the unique identifier of the interface that this profile corresponds to -
        /// this should be one of the enumerated values in the AudioInterfaceTypes enum
        /// </summary>
        public AudioInterfaceTypes InterfaceID { get; set; }
        /// <summary>
        /// Gets or sets a boolean representing whether or not this profile is active/enabled.
        /// </summary>
        public bool IsActive { get; set; }

        /// <summary>
        /// Returns an empty list, not null, when the query fails, so callers cannot tell a failure
        /// from having no profiles.
        /// </summary>
        public static List<AudioInterfaceProfile> GetAllProfiles(string connectionString)
        {
            return AudioDataAccess.GetAllAudioProfiles(connectionString);
        }

        public static List<AudioInterfaceProfile> GetActiveProfiles(string connectionString)
        {
            return AudioDataAccess.GetActiveAudioProfiles(connectionString);
        }

        /// <summary>
        /// Saves the given profile
        /// </summary>
        /// <param name="profileToSave">The profile to save</param>
        /// <param name="connectionString">The database connection string</param>
        /// <returns>The DB primary key of the saved profile</returns>
        public static int SaveProfile(AudioInterfaceProfile profileToSave, string connectionString)
        {
            // A return value of 0 means the save failed and the error was logged; no exception
            // reaches the caller.
            return AudioDataAccess.SaveAudioProfile(profileToSave, connectionString);
        }

        /// <summary>
        /// The profile row is removed before its settings, and each call catches and logs its own
        /// failure, so the settings delete still runs when the profile delete fails. The two calls
        /// do not share a transaction.
        /// </summary>
        public static void DeleteProfile(int profileId, string connectionString)
        {
            // Delete the profile
            AudioDataAccess.DeleteAudioProfile(profileId, connectionString);

            // Delete all settings for the profile
            AudioDataAccess.DeleteAudioProfileSettings(profileId, connectionString);
        }
    }
}
