using System.Collections.Generic;
using System.Linq;
using LandaRen.Core.Audio.DataAccess;

namespace LandaRen.Core.Audio
{
    /// <summary>
    /// Name/value pair belonging to one profile through ProfileID; Dapper maps rows to these
    /// properties by column name.
    /// </summary>
    public class AudioInterfaceSetting
    {
        /// <summary>
        /// Gets or sets the unique primary key of this setting (from table AudioInterfaceSettings) 
        /// </summary>
        public int SettingID { get; set; }
        /// <summary>
        /// Gets or sets the ID of the AudioInterfaceProfile this setting refers to
        /// </summary>
        public int ProfileID { get; set; }
        /// <summary>
        /// Gets or sets the name of the "property" of the interface that this setting relates to
        /// </summary>
        public string SettingName { get; set; }
        /// <summary>
        /// Gets or sets the value that the setting is permanently "set" to
        /// </summary>
        public string SettingValue { get; set; }

        /// <summary>
        /// An unknown profile ID and a failed query both give an empty list.
        /// </summary>
        public static List<AudioInterfaceSetting> GetAllSettingsForAudioProfile(int profileId, string connectionString)
        {
            return AudioDataAccess.GetAllSettingsForAudioProfile(profileId, connectionString);
        }

        /// <summary>
        /// Saves the given setting
        /// </summary>
        /// <param name="interfaceSetting">The setting to save</param>
        /// <param name="connectionString">The database connection string</param>
        /// <returns>The DB primary key of the saved setting</returns>
        public static int SaveSetting(AudioInterfaceSetting interfaceSetting, string connectionString)
        {
            // Returns 0 when the save fails, so treat 0 as failure rather than as a key.
            return AudioDataAccess.SaveAudioInterfaceSetting(interfaceSetting, connectionString);
        }
    }
}
