/*
 * Event argument classes for the recorder: one reports a recording's file, durations and state,
 * the other the length of a loaded sound. Fields are public and set once by the constructors.
 */
using System;

namespace MelmeTia
{
    public class RecordingInfoEventArgs : EventArgs
    {
        public string ControlName;
        public string FileFullNameAndPath;
        public bool IsAppending;
        /// <summary>
        /// The constructor doesn't set this, so it starts false until a handler or sender assigns
        /// it.
        /// </summary>
        public bool IsSaved;
        /// <summary>
        /// Both durations are passed as preformatted strings; one counts paused time and the other
        /// leaves it out.
        /// </summary>
        public string RecordingDurationWithPauses;
        public string RecordingDurationWithoutPauses;
        public string TrackingNumber;
        public string RecordingState;




        public RecordingInfoEventArgs(string trackingNumber, string controlName, string fileFullNameAndPath, string recordingDurationWithPauses, string recordingDurationWithoutPauses, bool isAppending, string recordingState)
        {
            TrackingNumber          = trackingNumber;
            ControlName             = controlName;
            FileFullNameAndPath         = fileFullNameAndPath;
            RecordingDurationWithPauses = recordingDurationWithPauses;
            RecordingDurationWithoutPauses = recordingDurationWithoutPauses;
            IsAppending             = isAppending;
            RecordingState          = recordingState;
        }
    }

    /// <summary>
    /// Carries the length of a loaded sound as text, in whatever format the sender chose.
    /// </summary>
    public class SoundLoadedEventArgs : EventArgs
    {
        public string SoundDuration;

        public SoundLoadedEventArgs(string duration)
        {
            this.SoundDuration = duration;
        }
    }
}
