namespace MelmeTia.Recordings
{
    /// <summary>
    /// State of a recording; Listening is auto-record waiting for audible data.
    /// </summary>
    public enum RecordingStateEnum
    {
        Stopped,
        Recording,
        Listening,
        Paused
    }
}
