/*
 * Keys for per-user settings, starting at LocalWebServiceUrl = 1; every later member takes the
 * next value, so PollingInterval is 28, and inserting or reordering members shifts every value
 * after that point.
 */
namespace LandaRen.TraceVoice.Lib
{
    public enum UserSettingsEnum
    {
        LocalWebServiceUrl = 1,
        ServerID,
        SilenceTimeoutSeconds,
        PlayDisclaimerAutomatically,
        DisclaimerVolume,
        SelectedDisclaimerFile,
        SilenceThresholdLevel,
        AutoSave,
        RecordingSource,
        AudioOutputSource,
        AlwaysOnTop,
        RecordingReminderSeconds,
        RememberPassphrase,
        Passphrase,
        PauseTimeoutSeconds,
        AppendMode,
        AutoRecordMode,
        AutoRecordAutoSave,
        /// <summary>
        /// Value 19; only the name is shared with ApplicationSettingsEnum.ViewMode, which is 11,
        /// and with the ViewMode enum.
        /// </summary>
        ViewMode,
        AutoRecordAllowClose,
        CustomUrlIntegrationOn,
        AutoRecordSecondsToStart,
        WaveFileDirectory,
        LastUserName,
        AutoSaveInterval,
        StartWithWindows,
        SkipSeconds,
        PollingInterval
    }
}
