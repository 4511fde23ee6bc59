namespace LandaRen.Core.Alarms
{
    /// <summary>
    /// Alarm types list for alarmNotices hash table keys and AlarmTypes values
    /// </summary>
    public enum AlarmTypes
    {
        /// <summary>
        /// Member order fixes the implicit values used as keys.
        /// </summary>
        Library,
        SQL,
    }
}
