using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using Microsoft.Practices.EnterpriseLibrary.Logging;

namespace LandaRen.Core.Alarms.DataAccess
{
    /// <summary>
    /// The Alarms Data Access Helper Class allows you to interface with the Alarms Database.
    /// </summary>
    public class AlarmsDataAccess
    {

        /// <summary>
        /// Logs an alarm update
        /// </summary>
        /// <param name="alarmType">The type of alarm</param>
        /// <param name="serverID">ID of the server being checked</param>
        /// <param name="dateUpdated">The updated alarm date</param>
        /// <param name="connectionString">The Connection String</param>
        /// <returns>void</returns>
        public static void LogUpdate(AlarmTypes alarmType, int serverID, DateTime dateUpdated, string connectionString)
        {

            // Each call builds its own database object from the connection string; nothing is kept
            // between calls, so every method can be used on its own.
            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_LogUpdate"))
            {

                // The enum is sent as its underlying int, so renumbering AlarmTypes members
                // changes which stored rows they match.
                _Database.AddInParameter(_DbCommand, "AlarmType", DbType.Int32, (int)alarmType);
                _Database.AddInParameter(_DbCommand, "ServerID", DbType.Int32, serverID);
                _Database.AddInParameter(_DbCommand, "DateUpdated", DbType.DateTime, dateUpdated);

                _Database.ExecuteNonQuery(_DbCommand);

            }

        }

        /// <summary>
        /// Returns all alarm definitions (active or disabled) by Type 
        /// </summary>
        /// <param name="alarmType">The type of alarm you are filtering under</param>
        public static LandaRen.Core.Alarms.DataAccess.AlarmsDataSet.AlarmDefinitionsDataTable GetAlarmDefinitionsByType(AlarmTypes alarmType, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString); 
            LandaRen.Core.Alarms.DataAccess.AlarmsDataSet _AlarmsDataSet = new AlarmsDataSet();

            AlarmsDataSet.AlarmDefinitionsDataTable _AlarmDefinitionsDataTable = null;

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_GetAlarmDefinitionsByType"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmType", DbType.Int32, (int)alarmType);

                // Rows are loaded into the typed AlarmDefinitions table by its name, so the
                // procedure's column names must match that table's schema for values to land in
                // the typed columns. An alarm type with no definitions gives an empty table, never
                // null.
                _Database.LoadDataSet(_DbCommand, _AlarmsDataSet, _AlarmsDataSet.AlarmDefinitions.TableName);           

            }

            // The table stays attached to the data set created above, so it keeps working after
            // the command is disposed.
            _AlarmDefinitionsDataTable = _AlarmsDataSet.AlarmDefinitions;

            return _AlarmDefinitionsDataTable;
                
        }

        /// <summary>
        /// Returns all alarm definitions (active only!) by Type 
        /// </summary>
        /// <param name="alarmType">The type of alarm you are filtering under</param>
        public static LandaRen.Core.Alarms.DataAccess.AlarmsDataSet.AlarmDefinitionsDataTable GetActiveAlarmDefinitionsByType(AlarmTypes alarmType, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            LandaRen.Core.Alarms.DataAccess.AlarmsDataSet _AlarmsDataSet = new AlarmsDataSet();

            AlarmsDataSet.AlarmDefinitionsDataTable _AlarmDefinitionsDataTable = null;

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_GetActiveAlarmDefinitionsByType"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmType", DbType.Int32, (int)alarmType);

                // Same loading rule as the unfiltered query; only the procedure differs, so the
                // active filter lives in the database.
                _Database.LoadDataSet(_DbCommand, _AlarmsDataSet, _AlarmsDataSet.AlarmDefinitions.TableName);

            }

            _AlarmDefinitionsDataTable = _AlarmsDataSet.AlarmDefinitions;

            return _AlarmDefinitionsDataTable;
            
        }

        /// <summary>
        /// Save's a Landaren Regsytrar Alarm Definition
        /// </summary>
        /// <param name="alarmDefinition">The alarm definition you are wishing to save</param>
        public static void SaveAlarmDefinition(AlarmDefinition alarmDefinition, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_SaveAlarmDefinition"))
            {

                // The Guid is the key passed to the threshold, active-status and parameter calls,
                // so it must be set before saving.
                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmDefinition.AlarmGuid);
                _Database.AddInParameter(_DbCommand, "AlarmType", DbType.Int32, (int)alarmDefinition.AlarmType);
                // String fields go as AnsiString, mapping to varchar, so characters outside the
                // server code page may not round-trip.
                _Database.AddInParameter(_DbCommand, "AlarmID", DbType.AnsiString, alarmDefinition.AlarmID);
                _Database.AddInParameter(_DbCommand, "AlarmSource", DbType.AnsiString, alarmDefinition.AlarmSource);
                _Database.AddInParameter(_DbCommand, "AlarmMessage", DbType.AnsiString, alarmDefinition.AlarmMessage);
                _Database.AddInParameter(_DbCommand, "SQLScript", DbType.AnsiString, alarmDefinition.SQLScript);
                // ThresholdValue is sent as Int32, matching the int read back by
                // GetAlarmThresholdValue.
                _Database.AddInParameter(_DbCommand, "ThresholdValue", DbType.Int32, alarmDefinition.ThresholdValue);
                _Database.AddInParameter(_DbCommand, "SupportsParameters", DbType.Boolean, alarmDefinition.SupportsParameters);
                _Database.AddInParameter(_DbCommand, "IsActive", DbType.Boolean, alarmDefinition.IsActive);

                _Database.ExecuteNonQuery(_DbCommand);

            }

        }

        /// <summary>
        /// Saves an Alarm Definition via the update statement instead of a save
        /// </summary>
        /// <param name="alarmDefinition">The alarm definition you are wishing to save</param>
        public static void SaveAlarmDefinitionViaUpdate(AlarmDefinition alarmDefinition, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            // Takes the same nine parameters as SaveAlarmDefinition; only the procedure differs,
            // so any field added to one call should be added to both.
            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_SaveAlarmDefinitionViaUpdate"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmDefinition.AlarmGuid);
                _Database.AddInParameter(_DbCommand, "AlarmType", DbType.Int32, (int)alarmDefinition.AlarmType);
                _Database.AddInParameter(_DbCommand, "AlarmID", DbType.AnsiString, alarmDefinition.AlarmID);
                _Database.AddInParameter(_DbCommand, "AlarmSource", DbType.AnsiString, alarmDefinition.AlarmSource);
                _Database.AddInParameter(_DbCommand, "AlarmMessage", DbType.AnsiString, alarmDefinition.AlarmMessage);
                _Database.AddInParameter(_DbCommand, "SQLScript", DbType.AnsiString, alarmDefinition.SQLScript);
                _Database.AddInParameter(_DbCommand, "ThresholdValue", DbType.Int32, alarmDefinition.ThresholdValue);
                _Database.AddInParameter(_DbCommand, "SupportsParameters", DbType.Boolean, alarmDefinition.SupportsParameters);
                _Database.AddInParameter(_DbCommand, "IsActive", DbType.Boolean, alarmDefinition.IsActive);

                _Database.ExecuteNonQuery(_DbCommand);

            }

        }

        /// <summary>
        /// Determines if an Alarm ID Already Exists
        /// </summary>
        /// <returns>True if exists, false if it does not</returns>
        public static bool AlarmExists(Guid alarmGuid, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_AlarmExists"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmGuid);

                // The stored procedure must return its count as a SQL int in the first column;
                // ExecuteScalar hands back a boxed object and unboxing anything else, or null when
                // no row comes back, throws an InvalidCastException or NullReferenceException.
                int _RowCount = (int)_Database.ExecuteScalar(_DbCommand);

                return _RowCount > 0;

            }

        }

        /// <summary>
        /// Determines if an Alarm AlarmID Already Exists
        /// </summary>
        /// <returns>True if an Alarm ID already exists, false if it does not</returns>
        public static bool AlarmIDExists(string alarmID, string connectionString)
        {

            // The value is passed as a parameter, not concatenated, so an alarm ID containing
            // quotes cannot alter the query.
            string _SqlQuery = "SELECT COUNT(1) FROM dbo.AlarmDefinitions WHERE AlarmID = @AlarmID";
            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetSqlStringCommand(_SqlQuery))
            {

                _Database.AddInParameter(_DbCommand, "AlarmID", DbType.AnsiString, alarmID);

                // COUNT(1) always yields exactly one int row, even when nothing matches, so this
                // cast sees 0 rather than null on a miss.
                int _RowCount = (int)_Database.ExecuteScalar(_DbCommand);

                return _RowCount > 0;

            }

        }

        /// <summary>
        /// Determines if an Alarm Source Already Exists
        /// </summary>
        /// <returns>True if an Alarm Source already exists, false if it does not</returns>
        public static bool AlarmSourceExists(string alarmSource, string connectionString)
        {

            string _SqlQuery = "SELECT COUNT(1) FROM dbo.AlarmDefinitions WHERE AlarmSource = @AlarmSource";
            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetSqlStringCommand(_SqlQuery))
            {
                _Database.AddInParameter(_DbCommand, "AlarmSource", DbType.AnsiString, alarmSource);

                int _RowCount = (int)_Database.ExecuteScalar(_DbCommand);

                return _RowCount > 0;

            }

        }

        /// <summary>
        /// Gets an Alarm Threshold Value
        /// </summary>
        /// <param name="alarmGuid">The alarm you will be querying</param>
        public static int GetAlarmThresholdValue(Guid alarmGuid, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_GetAlarmThresholdValue"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmGuid);

                // The procedure's first column must be a SQL int; if the alarm Guid matches no
                // row, ExecuteScalar returns null and this cast throws instead of returning a
                // default.
                return (int)_Database.ExecuteScalar(_DbCommand);

            }

        }

        /// <summary>
        /// Gets an Alarm IsActive Value
        /// </summary>
        /// <param name="alarmGuid">The alarm you will be querying</param>
        public static bool GetAlarmIsActiveStatus(Guid alarmGuid, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_GetAlarmIsActiveStatus"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmGuid);

                // The procedure must return a bit column; an unknown Guid yields null and the
                // unboxing cast throws, so callers should confirm the alarm exists first.
                return (bool)_Database.ExecuteScalar(_DbCommand);

            }


        }

        /// <summary>
        /// Updates an Alarm Threshold Value
        /// </summary>
        /// <param name="alarmGuid">The alarm you will be updating</param>
        /// <param name="thresholdValue">The threshold value you will be wishing to update to</param>
        public static void UpdateAlarmThresholdValue(Guid alarmGuid, int thresholdValue, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_UpdateAlarmThresholdValue"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmGuid);
                _Database.AddInParameter(_DbCommand, "ThresholdValue", DbType.Int32, thresholdValue);

                _Database.ExecuteNonQuery(_DbCommand);

            }

        }

        /// <summary>
        /// Updates an Alarm IsActive Value
        /// </summary>
        /// <param name="alarmGuid">The alarm you will be updating</param>
        /// <param name="isActive">The isActive value you will be wishing to update to</param>
        public static void UpdateAlarmIsActiveStatus(Guid alarmGuid, bool isActive, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_UpdateAlarmIsActiveStatus"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmGuid);
                _Database.AddInParameter(_DbCommand, "IsActive", DbType.Boolean, isActive);

                _Database.ExecuteNonQuery(_DbCommand);

            }

        }

        /// <summary>
        /// Returns all alarm parameters for a given alarm
        /// </summary>
        /// <param name="alarmGuid">The alarm we are getting parameters for</param>
        public static AlarmsDataSet.AlarmParametersDataTable GetAlarmParameters(Guid alarmGuid, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            AlarmsDataSet _AlarmsDataSet = new AlarmsDataSet();

            AlarmsDataSet.AlarmParametersDataTable _AlarmParametersDataTable = null;

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_GetAlarmParameters"))
            {

                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmGuid);

                // An alarm with no parameters gives an empty table, not null; column names from
                // the procedure must match the typed AlarmParameters schema.
                _Database.LoadDataSet(_DbCommand, _AlarmsDataSet, _AlarmsDataSet.AlarmParameters.TableName);

            }

            _AlarmParametersDataTable = _AlarmsDataSet.AlarmParameters;

            return _AlarmParametersDataTable;

        }

        /// <summary>
        /// Saves a Landaren Regsytrar Alarm Parameter
        /// </summary>
        /// <param name="alarmParameter">The alarm parameter you are wishing to save</param>
        public static void SaveAlarmParameter(AlarmParameter alarmParameter, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_SaveAlarmParameter"))
            {

                _Database.AddInParameter(_DbCommand, "ParameterID", DbType.Guid, alarmParameter.ParameterID);
                // AlarmGuid links the parameter to its definition, the same key GetAlarmParameters
                // filters on.
                _Database.AddInParameter(_DbCommand, "AlarmGuid", DbType.Guid, alarmParameter.AlarmGuid);
                _Database.AddInParameter(_DbCommand, "ParameterName", DbType.AnsiString, alarmParameter.ParameterName);
                _Database.AddInParameter(_DbCommand, "ParameterValue", DbType.AnsiString, alarmParameter.ParameterValue);

                _Database.ExecuteNonQuery(_DbCommand);

            }

        }

        /// <summary>
        /// Updates an Alarm Parameter Value
        /// </summary>
        /// <param name="parameterID">The Alarm Parameter ID you will be updating</param>
        /// <param name="parameterValue">The Value you will be wishing to update to</param>
        public static void UpdateAlarmParameterValue(Guid parameterID, string parameterValue, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetStoredProcCommand("Alarms_UpdateAlarmParameterValue"))
            {

                // Parameters are addressed by their own ParameterID, not by alarm and name, so the
                // caller must already hold that ID.
                _Database.AddInParameter(_DbCommand, "ParameterID", DbType.Guid, parameterID);
                _Database.AddInParameter(_DbCommand, "ParameterValue", DbType.AnsiString, parameterValue);

                _Database.ExecuteNonQuery(_DbCommand);

            }

        }

        /// <summary>
        /// Executes an SQL Alarm Scalar Script
        /// </summary>
        /// <param name="sqlScript">The Scalar Sql Script To Execute</param>
        /// <returns>The integer scalar result of the script</returns>
        public static int ExecuteSQLAlarmScript(string sqlScript, string connectionString)
        {

            SqlDatabase _Database = new SqlDatabase(connectionString);

            using (DbCommand _DbCommand = _Database.GetSqlStringCommand(sqlScript))
            {

                // The result is unboxed straight to int, so the script must return a single value
                // of SQL type int as its first column of the first row. A bigint such as
                // COUNT_BIG, a decimal, or an empty result set (null from ExecuteScalar) makes the
                // cast throw rather than convert. The script text runs exactly as stored, with no
                // parameters added.
                return (int) _Database.ExecuteScalar(_DbCommand);

            }

        }

    }
}
