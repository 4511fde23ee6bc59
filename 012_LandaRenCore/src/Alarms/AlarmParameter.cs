/*
 * Holds one named parameter value tied to an alarm by its guid, and moves lists of them to and
 * from the alarms data access layer. GetAlarmParameters reads the rows for one alarm and converts
 * each through LoadParameterFromRow, while SaveAlarmParameters passes each parameter to the data
 * layer one at a time, in list order.
 */
using System;
using System.Collections.Generic;

namespace LandaRen.Core.Alarms
{
    public class AlarmParameter
    {
        public AlarmParameter()
        { }

        public AlarmParameter(Guid parameterID, Guid alarmGuid, string parameterName, string parameterValue)
        {
            this.ParameterID = parameterID;
            this.AlarmGuid = alarmGuid;
            this.ParameterName = parameterName;
            this.ParameterValue = parameterValue;
        }

        public Guid ParameterID { get; set; }
        public Guid AlarmGuid { get; set; }
        public string ParameterName { get; set; }
        public string ParameterValue { get; set; }

        public static List<AlarmParameter> GetAlarmParameters(Guid alarmGuid, string connectionString)
        {
            List<AlarmParameter> alarmParameters = new List<AlarmParameter>();

            foreach (DataAccess.AlarmsDataSet.AlarmParametersRow dr in DataAccess.AlarmsDataAccess.GetAlarmParameters(alarmGuid, connectionString))
            {
                AlarmParameter parameter = LoadParameterFromRow(dr);
                
                // LoadParameterFromRow returns null only for a null row, so such rows are skipped
                // rather than added.
                if (parameter != null)
                {
                    alarmParameters.Add(parameter);
                }
            }

            return alarmParameters;
        }

        public static void SaveAlarmParameters(List<AlarmParameter> alarmParameters, string connectionString)
        {
            // An empty list saves nothing; a null list throws.
            foreach (AlarmParameter alarmparameter in alarmParameters)
            {
                DataAccess.AlarmsDataAccess.SaveAlarmParameter(alarmparameter, connectionString);
            }
        }

        private static AlarmParameter LoadParameterFromRow(DataAccess.AlarmsDataSet.AlarmParametersRow row)
        {
            if (row == null)
            {
                return null;
            }

            AlarmParameter parameter = new AlarmParameter();

            parameter.ParameterID = row.ParameterID;
            // The Guid constructor throws if the stored value is not a valid guid, whereas
            // ParameterID is copied directly.
            parameter.AlarmGuid = new Guid(row.AlarmGuid);
            parameter.ParameterName = row.ParameterName;
            parameter.ParameterValue = row.ParameterValue;

            return parameter;
        }
    }
}
