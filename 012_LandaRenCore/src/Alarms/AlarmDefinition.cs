using System;
using System.Collections.Generic;

namespace LandaRen.Core.Alarms
{
    /// <summary>
    /// Defines the main details of an alarm
    /// </summary>
    public class AlarmDefinition
    {
        /// <summary>
        /// The guid is the key used by the existence check and by every read or update by guid
        /// below.
        /// </summary>
        public Guid AlarmGuid { get; set; }
        public AlarmTypes AlarmType { get; set; }
        public string AlarmID { get; set; }
        public string AlarmSource { get; set; }
        public string AlarmMessage { get; set; }
        public string SQLScript { get; set; }
        public int ThresholdValue { get; set; }
        public bool SupportsParameters { get; set; }
        public bool IsActive { get; set; }
        /// <summary>
        /// Null unless the caller sets it; the loaders in this class never fill it.
        /// </summary>
        public List<AlarmParameter> AlarmParameters { get; set; }

        /// <summary>
        /// Logs the dateupdated as an event for the given alarm type and server
        /// </summary>
        /// <param name="alarmType">The alarm type to log for</param>
        /// <param name="serverID">the serverid to log for</param>
        /// <param name="dateUpdated">the date of the update</param>
        public static void LogUpdate(AlarmTypes alarmType, int serverID, DateTime dateUpdated, string connectionString)
        {
            DataAccess.AlarmsDataAccess.LogUpdate(alarmType, serverID, dateUpdated, connectionString);
        }

        /// <summary>
        /// Save the alarm deifniton to the database
        /// </summary>
        /// <param name="alarmDefinition">the alarm definition to save</param>
        public static void SaveAlarmDefinition(AlarmDefinition alarmDefinition, string connectionString)
        {
            // Only Library and SQL types are saved; any other AlarmTypes value falls through the
            // switch and nothing is written.
            switch (alarmDefinition.AlarmType)
            {
                case AlarmTypes.Library:
                    {
                        // A Library definition is written only when its guid is not stored yet, so
                        // saving an existing one again leaves the stored copy unchanged.
                        if (!AlarmDefinition.AlarmExists(alarmDefinition.AlarmGuid, connectionString))
                        {
                            DataAccess.AlarmsDataAccess.SaveAlarmDefinition(alarmDefinition, connectionString);
                        }

                        break;
                    }

                case AlarmTypes.SQL:
                    {
                        // SQL definitions are passed on every time, with no existence check.
                        DataAccess.AlarmsDataAccess.SaveAlarmDefinition(alarmDefinition, connectionString);
                        break;
                    }
            }
        }

        /// <summary>
        /// Save the alarm deifniton to the database using update so as not to change the guid when updating a definition
        /// </summary>
        /// <param name="alarmDefinition">the alarm definition to save</param>
        public static void SaveAlarmDefinitionViaUpdate(AlarmDefinition alarmDefinition, string connectionString)
        {
            // Definitions of any type other than SQL are ignored here without error.
            if (alarmDefinition.AlarmType == AlarmTypes.SQL)
            {
                DataAccess.AlarmsDataAccess.SaveAlarmDefinitionViaUpdate(alarmDefinition, connectionString);
            }
        }

        /// <summary>
        /// Does the alarm with the given guid exist
        /// </summary>
        /// <param name="alarmGuid">the guid to search for</param>
        /// <param name="connectionstring">the connection details to use</param>
        /// <returns>a boolean indicating if the alarm exists relating to the given guid</returns>
        public static bool AlarmExists(Guid alarmGuid, string connectionstring)
        {
            return DataAccess.AlarmsDataAccess.AlarmExists(alarmGuid, connectionstring);
        }

        /// <summary>
        /// Gets the threshold value for the given alarm guid
        /// </summary>
        /// <param name="alarmGuid">the guid to search for</param>
        /// <param name="connectionstring">the connection details to use</param>
        /// <returns>the threshold value for the given alarm guid</returns>
        public static int GetAlarmThresholdValue(Guid alarmGuid, string connectionstring)
        {
            return DataAccess.AlarmsDataAccess.GetAlarmThresholdValue(alarmGuid, connectionstring);
        }

        /// <summary>
        /// Gets the is active status value for the given alarmguid
        /// </summary>
        /// <param name="alarmGuid">the guid to search for</param>
        /// <param name="connectionstring">the connection details to use</param>
        /// <returns>the is active status value for the given alarm guid</returns>
        public static bool GetAlarmIsActiveStatus(Guid alarmGuid, string connectionstring)
        {
            return DataAccess.AlarmsDataAccess.GetAlarmIsActiveStatus(alarmGuid, connectionstring);
        }

        /// <summary>
        /// Updates the threshold value for the alarm with the given guid
        /// </summary>
        /// <param name="alarmGuid">the guid of the alarm to update</param>
        /// <param name="thresholdValue">the new threshold value</param>
        /// <param name="connectionstring">the connection details to use</param>
        public static void UpdateAlarmThresholdValue(Guid alarmGuid, int thresholdValue, string connectionstring)
        {
            DataAccess.AlarmsDataAccess.UpdateAlarmThresholdValue(alarmGuid, thresholdValue, connectionstring);
        }

        /// <summary>
        /// Updates the is active status value for the alarm with the given guid
        /// </summary>
        /// <param name="alarmGuid">the guid of the alarm to update</param>
        /// <param name="isActive">the new is active status value</param>
        /// <param name="connectionstring">the connection details to use</param>
        public static void UpdateAlarmIsActiveStatus(Guid alarmGuid, bool isActive, string connectionstring)
        {
            DataAccess.AlarmsDataAccess.UpdateAlarmIsActiveStatus(alarmGuid, isActive, connectionstring);
        }

        /// <summary>
        /// Gets all alarm definitions by the given alarm type
        /// </summary>
        /// <param name="alarmType">the alarm type to restrict the search to</param>
        /// <returns>a listing of alarm definitions by the given alarm type</returns>
        public static List<AlarmDefinition> GetAlarmDefinitionsByType(AlarmTypes alarmType, string connectionstring)
        {
            // Always returns a list, empty when no rows match; null rows are skipped.
            List<AlarmDefinition> alarmdefinitions = new List<AlarmDefinition>();

            foreach (DataAccess.AlarmsDataSet.AlarmDefinitionsRow dr in DataAccess.AlarmsDataAccess.GetAlarmDefinitionsByType(alarmType, connectionstring))
            {
                AlarmDefinition definition = LoadDefinitionFromRow(dr);

                if (definition != null)
                {
                    alarmdefinitions.Add(definition);
                }
            }

            return alarmdefinitions;
        }

        /// <summary>
        /// Gets all active alarm definitions by the given alarm type
        /// </summary>
        /// <param name="alarmType">the alarm type to restrict the search to</param>
        /// <returns>a listing of alarm definitions by the given alarm type</returns>
        public static List<AlarmDefinition> GetActiveAlarmDefinitionsByType(AlarmTypes alarmType, string connectionstring)
        {
            // Same as GetAlarmDefinitionsByType, except that the data access call applies the
            // active filter.
            List<AlarmDefinition> alarmdefinitions = new List<AlarmDefinition>();

            foreach(DataAccess.AlarmsDataSet.AlarmDefinitionsRow dr in DataAccess.AlarmsDataAccess.GetActiveAlarmDefinitionsByType(alarmType, connectionstring))
            {
                AlarmDefinition definition = LoadDefinitionFromRow(dr);

                if (definition != null)
                {
                    alarmdefinitions.Add(definition);
                }
            }

            return alarmdefinitions;
        }

        /// <summary>
        /// Loads a single AlarmDefinition from an AlarmDefinitionRow
        /// </summary>
        /// <param name="row">the row to load from</param>
        /// <returns>an AlarmDefinition</returns>
        private static AlarmDefinition LoadDefinitionFromRow(DataAccess.AlarmsDataSet.AlarmDefinitionsRow row)
        {
            if (row == null)
            {
                return null;
            }

            AlarmDefinition definition = new AlarmDefinition();

            definition.AlarmGuid = row.AlarmGuid;
            // The cast does not check the value, so a number outside AlarmTypes is kept as it is,
            // and both save methods would then skip that definition.
            definition.AlarmType = (AlarmTypes)row.AlarmType;
            // AlarmID and AlarmSource are read without a null check, so a null in either column
            // throws instead of defaulting.
            definition.AlarmID = row.AlarmID;
            definition.AlarmSource = row.AlarmSource;
            // Nullable columns fall back to defaults: empty text, a threshold of 0 and false for
            // both flags, so a missing IsActive reads as inactive.
            definition.AlarmMessage = row.IsAlarmMessageNull() ? string.Empty :  row.AlarmMessage;
            definition.SQLScript = row.IsSQLScriptNull() ? string.Empty : row.SQLScript;
            definition.ThresholdValue = row.IsThresholdValueNull() ? 0 : row.ThresholdValue;
            definition.SupportsParameters = row.IsSupportsParametersNull() ? false : row.SupportsParameters;
            definition.IsActive = row.IsIsActiveNull() ? false : row.IsActive;

            // AlarmParameters is not filled here and stays null; load them separately with
            // AlarmParameter.GetAlarmParameters.
            return definition;
        }
    }
}
