/*
 * Holds string constants shared across the core: notification event names, application codes,
 * transaction status values, and the names of command and transaction fields. The class has no
 * behavior. Because the members are const, their values are copied into each assembly that uses
 * them at compile time, so changing one requires rebuilding those assemblies.
 */
namespace LandaRen.Core.Common
{
	/// <summary>
	/// This class is used to hold all Core constants.
	/// </summary>
	public class CoreConstants
	{
		#region Notification Events
		
		/// <summary>
		/// Incoming fax events have a plain and an attachment variant; outgoing fax events have a
		/// success and a failure variant.
		/// </summary>
		public const string NOTIFICATION_EVENT_IN_FAX_SUCCESS = "InFaxSuccess";
		public const string NOTIFICATION_EVENT_IN_FAX_SUCCESS_ATTACHMENT = "InFaxSuccessAttachment";

		public const string NOTIFICATION_EVENT_OUT_FAX_SUCCESS = "OutFaxSuccess";
		public const string NOTIFICATION_EVENT_OUT_FAX_FAIL = "OutFaxFail";
		

		#endregion

		/// <summary>
		/// Each value equals the part of its constant name after the prefix.
		/// </summary>
		public const string TWSGAPP_WT = "WT";
		public const string TWSGAPP_AC = "AC";
		public const string TWSGAPP_AV = "AV";
		public const string TWSGAPP_A = "A";
		public const string TWSGAPP_MC = "MC";
		public const string TWSGAPP_SK = "SK";
		public const string TWSGAPP_VCT = "VCT";
		public const string TWSGAPP_CC = "CC";
		public const string TWSGAPP_FM = "FM";
		public const string TWSGAPP_SC = "SC";
		public const string TWSGAPP_DX = "DX";
		public const string TWSGAPP_FX = "FX";

        /// <summary>
        /// Several names share one value. ABORTED is used by STATUS_ABORTED, STATUS_AC_ABORTED,
        /// STATUS_MC_ABORTED and STATUS_SC_ABORTED. NEW is used by the AC, MC and SC groups, and
        /// READY by AC and SC. A status string alone therefore does not tell which group it came
        /// from.
        /// </summary>
        public const string STATUS_ABORTED = "ABORTED";
		public const string STATUS_AC_ABORTED = "ABORTED";
		public const string STATUS_AC_NEW = "NEW";
		public const string STATUS_AC_NOCALL = "NOCALL";
		public const string STATUS_AC_READY = "READY";
		public const string STATUS_AC_RESNEW = "RESNEW";
		public const string STATUS_AC_VMTN = "VMTN";
		public const string STATUS_AC_VM = "VM";
		public const string STATUS_FC_ABORTED = "FC-ABORTED";
		public const string STATUS_FC_ARCHIVE = "FC-ARCHIVE";
		public const string STATUS_FC_BUILD = "FC-BUILD";
		public const string STATUS_FC_CONVERTED = "FC-CONVERTED";
		public const string STATUS_FC_CONVERTED_Incomplete = "FC-CONVERTED-Incomplete";
		public const string STATUS_FC_CONVERTED_WErr = "FC-CONVERTED-WErr";
		public const string STATUS_FC_DEAD = "FC-DEAD";
		public const string STATUS_FC_DONE = "FC-DONE";
		public const string STATUS_FC_DONE_Incomplete = "FC-DONE-Incomplete";
        public const string STATUS_FC_FAILED = "FC-FAILED";
		public const string STATUS_FC_NEW = "FC-NEW";
		public const string STATUS_FC_NODTMF = "FC-NODTMF";
		public const string STATUS_FC_PCF01 = "FC-PCF01";
		public const string STATUS_FC_PCF02 = "FC-PCF02";
		public const string STATUS_FC_READY = "FC-READY";
		public const string STATUS_FC_REFERENCE = "FC-REFERENCE";
		public const string STATUS_FC_RESEND = "FC-RESEND";
		/// <summary>
		/// Unlike the rest of the FC group, these two values carry no FC- prefix, so a test for the
		/// FC- prefix will not match them.
		/// </summary>
		public const string STATUS_FC_SEND_X = "FaxSend-x";
		public const string STATUS_FC_SENDING = "FaxSending";
		public const string STATUS_FC_SIGPENDING = "FC-SIGPENDING";
		public const string STATUS_FC_RECVARCHIVE = "FC-RECVARCHIVE";
		public const string STATUS_FC_RECVCONVERTED = "FC-RECVCONVERTED";
		public const string STATUS_FC_RECVCONVERTED_WErr = "FC-RECVCONVERTED-WErr";
		public const string STATUS_FC_RECVDONE = "FC-RECVDONE";
		public const string STATUS_FC_RECVNODTMF = "FC-RECVNODTMF";
		public const string STATUS_FC_RECVREADY = "FC-RECVREADY";
		public const string STATUS_MC_ABORTED = "ABORTED";
		public const string STATUS_MC_NEW = "NEW";
		/// <summary>
		/// The -x endings are literal text in these values.
		/// </summary>
		public const string STATUS_MC_CONN_X = "CONN-x";
		public const string STATUS_MC_FINISH = "FINISH";
		public const string STATUS_MC_REC_X = "REC-x";
		public const string STATUS_SC_NEW = "NEW";
		public const string STATUS_SC_ABORTED = "ABORTED";
		public const string STATUS_SC_READY = "READY";

		/// <summary>
		/// Field names for a command's tracking number and its four numbered parameters, followed
		/// by the plain tracking number field.
		/// </summary>
		public const string CMD_TRACKNO = "CmdTrackNo";
		public const string PARM1 = "Parm1";
		public const string PARM2 = "Parm2";
		public const string PARM3 = "Parm3";
		public const string PARM4 = "Parm4";
		public const string TRACKNO = "TrackNo";
		#region transaction prefix data
		/// <summary>
		/// Field names for the team and type parts of the transaction prefix data.
		/// </summary>
		public const string TRAN_TEAM = "TranTeam";
		public const string TRAN_TYPE = "TranType";
		#endregion        
    }
}
