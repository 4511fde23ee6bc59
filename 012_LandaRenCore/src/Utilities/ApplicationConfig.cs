using System.Collections.Generic;
using LandaRen.Core.Servers;
using LandaRen.Core.Utilities.DataAccess;

namespace LandaRen.Core.Utilities
{
    /// <summary>
    /// Reads and writes application config settings
    /// </summary>
    public class ApplicationConfig
    {
        public ApplicationConfig(Server curServer)
        {
            this.CurrentServer = curServer;

            this.ConnectionString = this.CurrentServer.VoicertDb;
        }
        public ApplicationConfig(string connectionString)
        {
            this.ConnectionString = connectionString;
        }


        #region Properties

        protected Server CurrentServer { get; set; }

        protected string ConnectionString { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Looks up the setting with the desired name for the desired application.
        /// If it cannot find a setting with the desired information, it will
        /// return the passed in existing value.
        /// </summary>
        /// <param name="appCode"></param>
        /// <param name="settingName"></param>
        /// <param name="existingValue"></param>
        /// <returns></returns>
        public string GetSettingValue(ApplicationConfigTypes appCode, string settingName, string existingValue)
        {
            var dataAccess = new ApplicationConfigDataAccess(ConnectionString);

            return dataAccess.GetSettingValue(appCode, settingName, existingValue);
        }

        public List<ApplicationConfigSetting> GetAllSettingsForApplication(ApplicationConfigTypes appCode)
        {
            var dataAccess = new ApplicationConfigDataAccess(ConnectionString);

            return dataAccess.GetAllSettingsForApplication(appCode);
        }

        public void UpdateSettingValue(ApplicationConfigTypes applicationCode, string settingName, string settingValue)
        {
            var dataAccess = new ApplicationConfigDataAccess(ConnectionString);

            dataAccess.UpdateSettingValue(applicationCode, settingName, settingValue);
        }

        public void DeleteSetting(ApplicationConfigTypes applicationCode, string settingName)
        {
            var dataAccess = new ApplicationConfigDataAccess(ConnectionString);

            dataAccess.DeleteSetting(applicationCode, settingName);
        }

        #endregion
    }

    /// <summary>
    /// Holds very basic information about an application config setting
    /// </summary>
    public class ApplicationConfigSetting
    {
        public int ApplicationConfigID { get; set; }
        public ApplicationConfigTypes ApplicationCode { get; set; }
        public string SettingName { get; set; }
        public string SettingValue { get; set; }
    }
}
