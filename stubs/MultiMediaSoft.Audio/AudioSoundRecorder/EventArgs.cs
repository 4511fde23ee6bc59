// Part of the stand-in for the MultiMedia Soft AudioSoundRecorder control (no registry serves it):
// the event arguments its events carry.
using System;

namespace AudioSoundRecorder
{
    public class RecordingDurationEventArgs : EventArgs
    {
        /// <summary>Recorded length so far, in milliseconds (pauses left out).</summary>
        public int nDuration;

        public RecordingDurationEventArgs(int duration)
        {
            nDuration = duration;
        }
    }

    public class RecordingStoppedEventArgs : EventArgs
    {
    }

    public class RecordingFinalizationDoneEventArgs : EventArgs
    {
    }

    /// <summary>The sound of the last recording.</summary>
    public class RecordedSoundObject
    {
        internal int DurationMs;

        /// <summary>Length of the last recorded sound in milliseconds.</summary>
        public int GetDuration()
        {
            return DurationMs;
        }
    }
}
