/*
 * Simple data holders shared by the forms: recording status, patient search criteria, and the
 * signed-in user's session state.
 */
using System;

using LandaRen.Core.Utilities;
using LandaRen.TraceVoice.Lib;

namespace MelmeTia
{
    /// <summary>
    /// Marked serializable, so a status pair of track number and recording state can be serialized
    /// as a unit.
    /// </summary>
    [Serializable]
    public class RecordingInfo
    {
        public string TrackNo { get; set; }
        public RecordingStatusEnum Status { get; set; }
    }

    /// <summary>
    /// Patient lookup criteria; the protocol launch in Program fills only MRN, leaving the name and
    /// account fields null.
    /// </summary>
    public class SearchArguments
    {
        public string LastName { get; set; }
        public string FirstName { get; set; }
        public string MRN { get; set; }
        public string AccountNumber { get; set; }
    }

    /// <summary>
    /// Per-session state for the signed-in user: server, user, upload endpoints (FTP or REST) and
    /// flags, plus the exit and authentication markers.
    /// </summary>
    public class FormUser
    {
        public LandaRen.Core.Servers.Server CurrentServer { get; set; }
        public User CurrentUser { get; set; }
        public string FTPPassword { get; set; }
        public string FTPServerIPAddress { get; set; }
        public string FTPUserName { get; set; }
        public int FTPPort { get; set; }
        public bool RestUploadEnabled { get; set; }
        public string RestServiceUrl { get; set; }
        public bool IsExiting { get; set; }
        public bool IsFullyAuthenticated { get; set; }
        public LandaRen.Core.Flags.DataAccess.FlagDataSet.ApplicationFlagsDataTable UserAndTeamFlags { get; set; }
    }
}
