/*
 * Reads, saves and deletes audio interface profiles and their settings through stored procedures,
 * using Dapper over SQL Server. Each static method opens its own connection for a single call and
 * disposes it before returning, so no connection or transaction is shared between methods. Every
 * method catches any exception, logs the method name with the exception text, and returns a
 * fallback instead of throwing: an empty list for reads, 0 for saves and nothing for deletes.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Data.SqlClient;
using Dapper;

using LandaRen.Core.Exceptions;
using LandaRen.Core.Utilities;

namespace LandaRen.Core.Audio.DataAccess
{
    public class AudioDataAccess
    {
        #region Audio Profile Data Access Methods

        /// <summary>
        /// Returns every profile row, with columns mapped by name onto AudioInterfaceProfile
        /// properties; an empty list means either no rows or a failed query.
        /// </summary>
        public static List<AudioInterfaceProfile> GetAllAudioProfiles(string connectionString)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    // ToList runs inside the using block, so all rows are read before the
                    // connection is disposed.
                    return connection.Query<AudioInterfaceProfile>(
                            "AudioInterfaceProfiles_GetAllAudioProfiles",
                            commandType: System.Data.CommandType.StoredProcedure).ToList();
                }
            }
            catch (Exception ex)
            {
                // Log entries are keyed by class and method name so each failure can be traced to
                // its call.
                Log.LogEvent("AudioDataAccess.GetAllAudioProfiles", ExceptionHelper.ExceptionAsText(ex));

                return new List<AudioInterfaceProfile>();
            }
        }

        /// <summary>
        /// Works like GetAllAudioProfiles but calls the active-profiles procedure, which decides
        /// what counts as active.
        /// </summary>
        public static List<AudioInterfaceProfile> GetActiveAudioProfiles(string connectionString)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    return connection.Query<AudioInterfaceProfile>(
                            "AudioInterfaceProfiles_GetActiveAudioProfiles",
                            commandType: System.Data.CommandType.StoredProcedure).ToList();
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("AudioDataAccess.GetActiveAudioProfiles", ExceptionHelper.ExceptionAsText(ex));

                return new List<AudioInterfaceProfile>();
            }
        }

        /// <summary>
        /// Sends the profile, including its ProfileID, to the save procedure and returns the scalar
        /// it yields as the saved key; a caught failure also returns 0.
        /// </summary>
        public static int SaveAudioProfile(AudioInterfaceProfile audioProfile, string connectionString)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    return connection.ExecuteScalar<int>(
                        "AudioInterfaceProfiles_SaveProfile",
                        new 
                        {
                            ProfileID = audioProfile.ProfileID,
                            ProfileName = audioProfile.ProfileName,
                            IsActive = audioProfile.IsActive,
                            InterfaceName = (int)audioProfile.InterfaceID
                        },
                        commandType: System.Data.CommandType.StoredProcedure);
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("AudioDataAccess.SaveAudioProfile", ExceptionHelper.ExceptionAsText(ex));

                return 0;
            }
        }

        /// <summary>
        /// Removes only the profile row. Its settings are removed by DeleteAudioProfileSettings, a
        /// separate call on its own connection, so a failure in one does not undo the other.
        /// </summary>
        public static void DeleteAudioProfile(int profileId, string connectionString)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    connection.Execute(
                        "AudioInterfaceProfiles_DeleteProfile",
                        new
                        {
                            ProfileID = profileId
                        },
                        commandType: System.Data.CommandType.StoredProcedure);
                }
            }
            catch (Exception ex)
            {
                // The failure is only logged; the caller gets no signal that the delete did not
                // happen.
                Log.LogEvent("AudioDataAccess.DeleteAudioProfile", ExceptionHelper.ExceptionAsText(ex));
            }
        }

        /// <summary>
        /// Deletes the settings for one profile through its own procedure and connection; any error
        /// is logged and swallowed as in DeleteAudioProfile.
        /// </summary>
        public static void DeleteAudioProfileSettings(int profileId, string connectionString)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    connection.Execute(
                        "AudioInterfaceSettings_DeleteProfileSettings",
                        new
                        {
                            ProfileID = profileId
                        },
                        commandType: System.Data.CommandType.StoredProcedure);
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("AudioDataAccess.DeleteAudioProfileSettings", ExceptionHelper.ExceptionAsText(ex));
            }
        }

        #endregion

        #region Audio Interface Setting Data Access Methods

        /// <summary>
        /// Returns the settings for one profile, mapped by column name; an empty list covers both a
        /// profile with no settings and a failed query.
        /// </summary>
        public static List<AudioInterfaceSetting> GetAllSettingsForAudioProfile(int profileId, string connectionString)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    return connection.Query<AudioInterfaceSetting>(
                            "AudioInterfaceSettings_GetAllSettingsForAudioProfile",
                            new { ProfileID = profileId },
                            commandType: System.Data.CommandType.StoredProcedure).ToList();
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("AudioDataAccess.GetAllSettingsForAudioProfile", ExceptionHelper.ExceptionAsText(ex));

                return new List<AudioInterfaceSetting>();
            }
        }

        /// <summary>
        /// Sends all four setting fields to the save procedure and returns the scalar it yields as
        /// the setting key, or 0 when an exception is caught.
        /// </summary>
        public static int SaveAudioInterfaceSetting(AudioInterfaceSetting interfaceSetting, string connectionString)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    return connection.ExecuteScalar<int>(
                        "AudioInterfaceSettings_SaveSetting",
                        new 
                        {
                            SettingID = interfaceSetting.SettingID,
                            ProfileID = interfaceSetting.ProfileID,
                            SettingName = interfaceSetting.SettingName,
                            SettingValue = interfaceSetting.SettingValue
                        },
                        commandType: System.Data.CommandType.StoredProcedure);
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("AudioDataAccess.SaveAudioInterfaceSetting", ExceptionHelper.ExceptionAsText(ex));

                return 0;
            }
        }

        #endregion
    }
}
