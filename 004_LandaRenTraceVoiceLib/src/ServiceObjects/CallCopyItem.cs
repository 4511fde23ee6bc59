/*
 * Mutable, serializable record of one call and its recording: queue and call IDs, device and agent
 * strings, ANI and DNIS, four user fields, start and end times, the recording path and an error
 * text. Every property only reads or writes its private backing field, with no checks, defaults or
 * derived values. Nothing in the class keeps the fields consistent with each other, so callers set
 * related values together.
 */
using System;

namespace LandaRen.TraceVoice.Lib.ServiceObjects
{
    /// <summary>
    /// Binary serialization stores the private fields by name, so renaming a field changes the
    /// serialized shape even when the property names stay the same.
    /// </summary>
    [Serializable]
    public class CallCopyItem
    {

        /// <summary>
        /// Holds Guid.Empty until a caller sets it; nothing in the class generates an ID.
        /// </summary>
        private Guid callCopyQueueID;
        /// <summary>
        /// A plain int; this class gives its values no fixed meaning.
        /// </summary>
        private int callState;
        private string globalCallID;
        private string deviceID;
        private string deviceAlias;
        private string agentID;
        private string ani;
        private string dnis;
        private string user1;
        private string user2;
        private string user3;
        private string user4;
        private bool isRecording;
        /// <summary>
        /// All four DateTime fields start at DateTime.MinValue, so an unset time reads as that
        /// value rather than as null.
        /// </summary>
        private DateTime callStart;
        private DateTime recordingStart;
        private DateTime recordingEnd;
        private DateTime callEnd;
        private string recordingPath;
        private string recordingError;
        /// <summary>
        /// Backs the RecordingID property even though the two names differ.
        /// </summary>
        private int recordID;


        public Guid CallCopyQueueID
        {
            get { return callCopyQueueID; }
            set { callCopyQueueID = value; }
        }

        public int CallState
        {
            get { return callState; }
            set { callState = value; }
        }

        public string GlobalCallID
        {
            get { return globalCallID; }
            set { globalCallID = value; }
        }

        public string DeviceID
        {
            get { return deviceID; }
            set { deviceID = value; }
        }

        public string DeviceAlias
        {
            get { return deviceAlias; }
            set { deviceAlias = value; }
        }

        public string AgentID
        {
            get { return agentID; }
            set { agentID = value; }
        }

        public string Ani
        {
            get { return ani; }
            set { ani = value; }
        }

        public string Dnis
        {
            get { return dnis; }
            set { dnis = value; }
        }

        public string User1
        {
            get { return user1; }
            set { user1 = value; }
        }

        public string User2
        {
            get { return user2; }
            set { user2 = value; }
        }

        public string User3
        {
            get { return user3; }
            set { user3 = value; }
        }

        public string User4
        {
            get { return user4; }
            set { user4 = value; }
        }

        /// <summary>
        /// False by default; setting it leaves RecordingStart and RecordingEnd untouched, so
        /// callers must update those times themselves.
        /// </summary>
        public bool IsRecording
        {
            get { return isRecording; }
            set { isRecording = value; }
        }

        public DateTime CallStart
        {
            get { return callStart; }
            set { callStart = value; }
        }


        public DateTime RecordingStart
        {
            get { return recordingStart; }
            set { recordingStart = value; }
        }

        public DateTime RecordingEnd
        {
            get { return recordingEnd; }
            set { recordingEnd = value; }
        }

        public DateTime CallEnd
        {
            get { return callEnd; }
            set { callEnd = value; }
        }

        public string RecordingPath
        {
            get { return recordingPath; }
            set { recordingPath = value; }
        }

        public string RecordingError
        {
            get { return recordingError; }
            set { recordingError = value; }
        }


        /// <summary>
        /// Reads and writes recordID; because the names differ, search for both when renaming
        /// either one.
        /// </summary>
        public int RecordingID
        {
            get { return recordID; }
            set { recordID = value; }
        }
    }


}
