using System;

using LandaRen.Core.Alarms.DataAccess;

namespace LandaRen.Core.Alarms
{
    /// <summary>
    /// Deprecation record for one alarm, keyed by AlarmGuid and loaded through AlarmsDataAccess.
    /// </summary>
    public class AlarmDeprecation
    {
        /// <summary>
        /// Gets or sets the unique identifier of the alarm (table: Alarms) that this deprecation stub corresponds to
        /// </summary>
        public Guid AlarmGuid { get; set; }
        /// <summary>
        /// Gets or sets the date that this alarm was deprecated, or put another way, the date the alarm was put IN service
        /// </summary>
        public DateTime DateDeprecated { get; set; }
        /// <summary>
        /// Gets or sets a boolean representing whether this record has yet been processed
        /// </summary>
        public bool IsProcessed { get; set; }
        /// <summary>
        /// Gets or sets the date that this record was processed
        /// </summary>
        public DateTime DateProcessed { get; set; }

        /// <summary>
        /// Gets the deprecation record stored for the given alarm GUID.
        /// </summary>
        public static AlarmDeprecation GetAlarmDeprecation(Guid alarmGuid, string connectionString)
        {
            return AlarmsDataAccess.GetAlarmDeprecation(alarmGuid, connectionString);
        }

        /// <summary>
        /// Only the GUID is sent, so this object's IsProcessed and DateProcessed stay unchanged
        /// until the record is loaded again.
        /// </summary>
        public static void MarkAsProcessed(Guid alarmGuid, string connectionString)
        {
            AlarmsDataAccess.MarkAlarmDeprecationAsProcessed(alarmGuid, connectionString);
        }
    }
}
