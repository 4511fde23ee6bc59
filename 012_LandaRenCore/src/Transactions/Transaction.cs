/*
 * Looks up and updates transactions, identified by integer tracking numbers, in the databases of
 * one Server. Most instance methods build a fresh TransactionDataAccess from the server's
 * VoicertDb connection string and run one query. The result is either returned as is or copied
 * from a DataRow into a details object whose IsEmpty flag marks a missing row. Static switches
 * convert between stored transaction-type codes, TWSG application codes, ApplicationEnum values,
 * display names and status strings. Media locations combine a server media root, a thousands
 * folder and the tracking number, and AddTransactionFileToServer places files there by local copy
 * or over FTP.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Web;
using LandaRen.Core.Communication;
using LandaRen.Core.Contact;
using LandaRen.Core.Servers;
using LandaRen.Core.Transactions.DataAccess;
using LandaRen.Core.Utilities;

namespace LandaRen.Core.Transactions
{
	/// <summary>
	/// Holds no state besides the server given at construction. Each method opens its own
	/// data-access object, so calls need no particular order and share nothing between them.
	/// </summary>
	public class Transaction
	{
		/// <summary>
		/// The server supplies the VoicertDb and VServerDb connection strings and the ServerID used
		/// to look up media roots.
		/// </summary>
		public Transaction(Server curServer)
		{
			CurrentServer = curServer;
		}

		protected Server CurrentServer { get; set; }

		/// <summary>
		/// Applies each group ID in list order, with one AssignSecurityGroup call and one
		/// data-access object per item. An empty list does nothing, and duplicates are passed
		/// through unchanged.
		/// </summary>
		public void AssignPermissions(int trackingNumber, List<string> secGroupList)
		{
			foreach (string item in secGroupList)
			{
				AssignSecurityGroup(trackingNumber, item);
			}
		}

		public void AssignSecurityGroup(int trackingNumber, string secGroupID)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			dao.AssignSecurityGroup(trackingNumber, secGroupID);
		}

		/// <summary>
		/// Static overload for callers that have a connection string but no Server. It runs the
		/// same query as the instance overload below.
		/// </summary>
		public static int GetTrackingNumber(string rhaID, string voicertConnectionString)
		{
			var dao = new TransactionDataAccess(voicertConnectionString);
			return dao.GetTrackingNumber(rhaID);
		}

		public int GetTrackingNumber(string rhaID)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetTrackingNumber(rhaID);
		}

		public int GetAudioRecordingLength(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetAudioRecordingLength(trackingNumber);
		}

		/// <summary>
		/// Builds the thousands bucket folder name from the tracking number, which is zero-padded
		/// only below 1000. For example, 123456 becomes "123" + "000" = "123000", and 1000 becomes
		/// "1000". Any value under 1000, including zero and negatives, maps to "0000".
		/// </summary>
		public static string GetTrackingNumberFolder(int trackingNumber)
		{
			string returnVal;

			if (trackingNumber < 1000)
			{
				returnVal = "0000";
			}
			else
			{
				// Drops the last three decimal digits and appends three zeros. Numbers of 1000 or
				// more always have at least four digits, so the Remove call is in range.
				returnVal = trackingNumber.ToString().Remove(trackingNumber.ToString().Length - 3, 3) + "000";
			}

			return returnVal;
		}

		/// <summary>
		/// The extension is joined with a dot here, so it is passed without one.
		/// AddTransactionFileToServer expects it with the dot. For example, trackno 123456, part
		/// "_a" and extension "wav" give "&lt;media root&gt;\123000\123456\123456_a.wav".
		/// </summary>
		public static string MakeTranFileName(Server currentServer, int trackno, string transactionPart, string extension)
		{
			string filename = String.Format("{0}{1}.{2}", trackno.ToString(), transactionPart, extension);
			var dao = new TransactionDataAccess(currentServer.VoicertDb);
			// The media root is looked up for the given server's ServerID. It is then combined
			// with the thousands folder, the tracking-number folder and the file name.
			string path = System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(dao.GetMediaFilePath(currentServer.ServerID), GetTrackingNumberFolder(trackno)), trackno.ToString()), filename);
			return path;
		}

		public string GetMediaFilePath()
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetMediaFilePath(CurrentServer.ServerID);
		}

		/// <summary>
		/// Returns null when no auto-record row exists or its RecordingPath column is DBNull.
		/// Otherwise it returns the column's string form.
		/// </summary>
		public string GetAllCallMonitorRecordingPath(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow details = dao.GetVoiceAutoRecordDetails(trackingNumber);
			if (details == null || details.IsNull("RecordingPath"))
			{
				return null;
			}
			return details["RecordingPath"].ToString();
		}

		/// <summary>
		/// Unlike the other lookups, this one queries the VServerDb connection.
		/// GetACTransactionFilePath builds on the root it returns.
		/// </summary>
		public string GetACMediaFilePath()
		{
			var dao = new TransactionDataAccess(CurrentServer.VServerDb);
			return dao.GetACMediaFilePath(CurrentServer.ServerID);
		}

		public string GetSubType(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetSubType(trackingNumber);
		}

		/// <summary>
		/// Static form that takes a connection string instead of relying on the instance's server.
		/// </summary>
		public static string GetTransactionTeam(int trackingNumber, string connectionString)
		{
			var dao = new TransactionDataAccess(connectionString);
			return dao.GetTransactionTeam(trackingNumber);
		}

		/// <summary>
		/// Gets the type of transaction.
		/// </summary>
		/// <param name="trackingNumber">The tracking number.</param>
		/// <returns></returns>
		public ApplicationEnum GetTransactionType(int trackingNumber)
		{
			// -1 is treated as "no transaction" and answered without touching the database.
			if (trackingNumber == -1)
			{
				return ApplicationEnum.Unknown;
			}

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			// Key carries the transaction type and Value the sub-transaction type. Both are handed
			// to the string overload, which needs the sub type to tell the audio variants apart.
			KeyValuePair<string, string> subType = dao.GetTransactionAndSubTransactionType(trackingNumber);

			// A blank or whitespace-only type code is treated as unknown before it reaches the
			// code switch.
			if (String.IsNullOrWhiteSpace(subType.Key))
			{
				return ApplicationEnum.Unknown;
			}

			return GetTransactionType(subType.Key, subType.Value);
		}

		/// <summary>
		/// Differs from GetTransactionType(int) by reading only the main type code. AV and CCM
		/// transactions therefore never resolve to their sub-type variants here.
		/// </summary>
		public ApplicationEnum GetVoicertTransactionType(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			string transactionType = dao.GetVoicertTransactionType(trackingNumber);

			return GetTransactionType(transactionType);
		}

		/// <summary>
		/// Returns the raw stored type code without mapping it to ApplicationEnum.
		/// </summary>
		public string GetTransactionTranType(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);

			return dao.GetVoicertTransactionType(trackingNumber);
		}

		/// <summary>
		/// Goes through the enum, so a tracking number of -1 or an unrecognised code yields
		/// "Unknown".
		/// </summary>
		public string GetTransactionTypeName(int trackingNumber)
		{
			ApplicationEnum transactionType = GetTransactionType(trackingNumber);
			return GetTransactionTypeName(transactionType);
		}

		/// <summary>
		/// Gets the type of twsg transaction.
		/// </summary>
		/// <param name="tranType">The tran type from voicert.dbo.txn_Transaction.</param>
		/// <param name="subTranType">From voicert.dbo.txn_VoiceOnDemand.</param>
		/// <returns></returns>
		public static ApplicationEnum GetTransactionType(string tranType, string subTranType = null)
		{
			// Codes are matched exactly and case-sensitively, so "av" falls to Unknown.
			if (string.IsNullOrEmpty(tranType))
			{
				return ApplicationEnum.Unknown;
			}

			switch (tranType)
			{
				case "A":
				case "AC":
					return ApplicationEnum.AutomatedCall;

				// The sub type only refines AV. "CL" gives AudioDischarge, "FF" gives
				// AudioFaceToFace, and a null, empty or other sub type gives VoiceOnDemand.
				case "AV":
					if (string.IsNullOrEmpty(subTranType))
					{
						return ApplicationEnum.VoiceOnDemand;
					}

					switch (subTranType)
					{
						case "CL":
							return ApplicationEnum.AudioDischarge;

						case "FF":
							return ApplicationEnum.AudioFaceToFace;
					}

					return ApplicationEnum.VoiceOnDemand;

				case "FC":
					return ApplicationEnum.FaxCert;

				case "FCA":
					return ApplicationEnum.FaxCertArchive;

				case "FCI":
					return ApplicationEnum.FaxCertInbound;

				case "MC":
					return ApplicationEnum.MonitoredCall;

				case "SK":
					return ApplicationEnum.GaltaTec;

				case "VCT":
					return ApplicationEnum.Tracker;

				// CCM with sub type "IMP" is AudioImport, and every other CCM is
				// AllCallMonitoring.
				case "CCM":
					if (!string.IsNullOrEmpty(subTranType) && (subTranType == "IMP"))
					{
						return ApplicationEnum.AudioImport;
					}

					return ApplicationEnum.AllCallMonitoring;

				case "CCD":
					return ApplicationEnum.AllCallOnDemand;

				case "FM":
					return ApplicationEnum.Forms;

				case "SC":
					return ApplicationEnum.VoiCentral;

				case "DOC":
					return ApplicationEnum.Document;
				default:
					return ApplicationEnum.Unknown;
			}
		}

		/// <summary>
		/// Parses TWSG application codes, which differ from the stored transaction codes above: fax
		/// is "FX", call monitoring is "CC" and documents are "DX". No code maps to the audio
		/// sub-types or the FaxCert archive and inbound variants.
		/// </summary>
		public static ApplicationEnum GetApplicationForTWSGApp(string appCode)
		{
			if (string.IsNullOrEmpty(appCode))
			{
				return ApplicationEnum.Unknown;
			}

			switch (appCode)
			{
				case "A":
				case "AC":
					return ApplicationEnum.AutomatedCall;

				case "AV":
					return ApplicationEnum.VoiceOnDemand;

				case "FX":
					return ApplicationEnum.FaxCert;

				case "MC":
					return ApplicationEnum.MonitoredCall;

				case "SK":
					return ApplicationEnum.GaltaTec;

				case "VCT":
					return ApplicationEnum.Tracker;

				case "CC":
					return ApplicationEnum.AllCallMonitoring;

				case "FM":
					return ApplicationEnum.Forms;

				case "SC":
					return ApplicationEnum.VoiCentral;

				case "DX":
					return ApplicationEnum.Document;

				default:
					return ApplicationEnum.Unknown;
			}
		}

		/// <summary>
		/// Reverse of GetApplicationForTWSGApp, but several enum values share a code: all audio
		/// variants become "AV", all fax variants "FX" and both call-monitoring values "CC".
		/// AutomatedCall always gives "A", never "AC". Tracker, Unknown and any unlisted value give
		/// null.
		/// </summary>
		public static string GetTwsgAppCode(ApplicationEnum application)
		{
			switch (application)
			{
				case ApplicationEnum.GaltaTec:
					return "SK";

				case ApplicationEnum.VoiceOnDemand:
				case ApplicationEnum.AudioImport:
				case ApplicationEnum.AudioDischarge:
				case ApplicationEnum.AudioFaceToFace:
					return "AV";

				case ApplicationEnum.FaxCertInbound:
				case ApplicationEnum.FaxCertArchive:
				case ApplicationEnum.FaxCert:
					return "FX";

				case ApplicationEnum.AutomatedCall:
					return "A";

				case ApplicationEnum.MonitoredCall:
					return "MC";

				case ApplicationEnum.AllCallMonitoring:
				case ApplicationEnum.AllCallOnDemand:
					return "CC";

				case ApplicationEnum.Forms:
					return "FM";

				case ApplicationEnum.VoiCentral:
					return "SC";

				case ApplicationEnum.Document:
					return "DX";
				default:
					return null;
			}
		}

		/// <summary>
		/// Maps back to stored transaction codes. AudioImport and AllCallOnDemand both give "CCM",
		/// while parsing "CCD" yields AllCallOnDemand, so this is not an exact inverse of the
		/// string overload. Tracker and Unknown give null.
		/// </summary>
		public static string GetTransactionType(ApplicationEnum application)
		{
			switch (application)
			{
				case ApplicationEnum.GaltaTec:
					return "SK";

				case ApplicationEnum.VoiceOnDemand:
				case ApplicationEnum.AudioDischarge:
				case ApplicationEnum.AudioFaceToFace:
					return "AV";

				case ApplicationEnum.FaxCertInbound:
					return "FCI";

				case ApplicationEnum.FaxCertArchive:
					return "FCA";

				case ApplicationEnum.FaxCert:
					return "FC";

				case ApplicationEnum.AutomatedCall:
					return "A";

				case ApplicationEnum.MonitoredCall:
					return "MC";

				case ApplicationEnum.AllCallMonitoring:
				case ApplicationEnum.AllCallOnDemand:
				case ApplicationEnum.AudioImport:
					return "CCM";

				case ApplicationEnum.Forms:
					return "FM";

				case ApplicationEnum.VoiCentral:
					return "SC";

				case ApplicationEnum.Document:
					return "DOC";
				default:
					return null;
			}
		}

		/// <summary>
		/// Any enum value not listed falls to "Trace". AllCallMonitoring and AllCallOnDemand share
		/// one display name.
		/// </summary>
		public static string GetTransactionTypeName(ApplicationEnum application)
		{
			switch (application)
			{
				case ApplicationEnum.Unknown:
					return "Unknown";

				case ApplicationEnum.Tracker:
					return "Tracker";

				case ApplicationEnum.GaltaTec:
					return "GaltaTec";

				case ApplicationEnum.VoiceOnDemand:
					return "Voice/On-Demand";

				case ApplicationEnum.FaxCertInbound:
					return "Fax Inbound";

				case ApplicationEnum.FaxCertArchive:
					return "Fax - Paper";

				case ApplicationEnum.FaxCert:
					return "Fax Outbound";

				case ApplicationEnum.AutomatedCall:
					return "Automated Call";

				case ApplicationEnum.MonitoredCall:
					return "Voice/Anywhere";

				case ApplicationEnum.AllCallMonitoring:
				case ApplicationEnum.AllCallOnDemand:
					return "Voice/Auto-Record";

				case ApplicationEnum.VoiCentral:
					return "VoiCentral";

				case ApplicationEnum.Forms:
					return "Form";

				case ApplicationEnum.Document:
					return "Document";

				case ApplicationEnum.AudioDischarge:
					return "Voice/Discharge";

				case ApplicationEnum.AudioImport:
					return "Voice/Imported";

				case ApplicationEnum.AudioFaceToFace:
					return "Voice/Face-to-Face";

				default:
					return "Trace";
			}
		}

		/// <summary>
		/// The two overloads differ only in whether the fax query is filtered by user ID. Both then
		/// share the row mapping and the originating-number lookup.
		/// </summary>
		public FaxCertDetails GetFaxCertDetails(int trackingNumber, string userId)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			FaxCertDetails details = GetFaxCertDetailsRecord(dao.GetFaxCertDetails(trackingNumber, userId));
			// The outbound originating number comes from the RemoteID key of the FaxFormat section
			// in faxcert.ini, read through ReadINI with the VoicertDb connection. It is fetched
			// only when a fax row was found.
			if (!details.IsEmpty)
			{
				details.OutboundOriginatingNumber = ReadINI.GetValue(CurrentServer.VoicertDb, "faxcert.ini", "FaxFormat", "RemoteID");
			}
			return details;
		}

		public FaxCertDetails GetFaxCertDetails(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			FaxCertDetails details = GetFaxCertDetailsRecord(dao.GetFaxCertDetails(trackingNumber));
			if (!details.IsEmpty)
			{
				details.OutboundOriginatingNumber = ReadINI.GetValue(CurrentServer.VoicertDb, "faxcert.ini", "FaxFormat", "RemoteID");
			}
			return details;
		}

		/// <summary>
		/// Converts a stored status string to StatusEnum. The fixed codes are compared after
		/// upper-casing, so the mixed-case strings produced by GetStatusForStatusEnum parse back.
		/// NEW, ABORTED and READY depend on the application; an application without a case for them
		/// leaves None. The status must not be null.
		/// </summary>
		public static StatusEnum GetStatusEnumForStatus(ApplicationEnum twsgApp, string status, out int lineVal)
		{
			StatusEnum statusEnum = StatusEnum.None;
			// lineVal stays -1 unless one of the prefix forms below supplies a number.
			lineVal = -1;

			switch (status.ToUpper())
			{
				case "FC-NODTMF":
					statusEnum = StatusEnum.FcNoDtmf;
					break;

				case "FC-ARCHIVE":
					statusEnum = StatusEnum.FcArchive;
					break;

				case "FC-ABORTED":
					statusEnum = StatusEnum.FcAborted;
					break;

				case "FC-DEAD":
					statusEnum = StatusEnum.FcDead;
					break;

				case "FC-BUILD":
					statusEnum = StatusEnum.FcBuild;
					break;

				case "FC-REFERENCE":
					statusEnum = StatusEnum.FcReference;
					break;

				case "FC-FAILED":
					statusEnum = StatusEnum.FcFailed;
					break;

				case "FC-DONE":
					statusEnum = StatusEnum.FcDone;
					break;

				case "FC-PCF01":
					statusEnum = StatusEnum.FcPcf01;
					break;

				case "FC-PCF02":
					statusEnum = StatusEnum.FcPcf02;
					break;

				case "FC-NEW":
					statusEnum = StatusEnum.FcNew;
					break;

				case "FC-RESEND":
					statusEnum = StatusEnum.FcResend;
					break;

				case "FC-READY":
					statusEnum = StatusEnum.FcReady;
					break;

				case "FC-DONE-INCOMPLETE":
					statusEnum = StatusEnum.FcDoneIncomplete;
					break;

				case "FC-CONVERTED-INCOMPLETE":
					statusEnum = StatusEnum.FcConvertedIncomplete;
					break;

				case "FC-RECVCONVERTED-WERR":
					statusEnum = StatusEnum.FcRecvConvertedWErr;
					break;

				case "FC-CONVERTED-WERR":
					statusEnum = StatusEnum.FcConvertedWErr;
					break;

				case "FINISH":
					statusEnum = StatusEnum.McFinish;
					break;

				case "RESNEW":
					statusEnum = StatusEnum.AcResNew;
					break;

				case "NOCALL":
					statusEnum = StatusEnum.AcNoCall;
					break;

				case "VMTN":
					statusEnum = StatusEnum.AcVmtn;
					break;

				case "VM":
					statusEnum = StatusEnum.AcVm;
					break;

				case "NEW":
					switch (twsgApp)
					{
						case ApplicationEnum.AutomatedCall:
							statusEnum = StatusEnum.AcNew;
							break;

						case ApplicationEnum.MonitoredCall:
							statusEnum = StatusEnum.McNew;
							break;

						case ApplicationEnum.VoiCentral:
							statusEnum = StatusEnum.ScNew;
							break;
					}
					break;

				case "ABORTED":
					switch (twsgApp)
					{
						case ApplicationEnum.AutomatedCall:
							statusEnum = StatusEnum.AcAborted;
							break;

						case ApplicationEnum.MonitoredCall:
							statusEnum = StatusEnum.McAborted;
							break;

						case ApplicationEnum.VoiCentral:
							statusEnum = StatusEnum.ScAborted;
							break;
					}
					break;

				case "READY":
					switch (twsgApp)
					{
						case ApplicationEnum.AutomatedCall:
							statusEnum = StatusEnum.AcReady;
							break;

						case ApplicationEnum.VoiCentral:
							statusEnum = StatusEnum.ScReady;
							break;
					}
					break;
			}

			// The prefix checks use the status as given, without upper-casing, and override any
			// result from the switch. For example, "FaxSend-A-2" splits into "FaxSend", "A" and
			// "2", so lineVal is 2 and the result is FcSending. The third dash-separated part must
			// be present.
			if (status.StartsWith("FaxSend"))
			{
				lineVal = status.Split(new char[] { '-' })[2].ToInt();
				statusEnum = StatusEnum.FcSending;
			}
			else if (status.StartsWith("CONN"))
			{
				// "CONN-4" splits into "CONN" and "4", giving lineVal 4 and McConnected. "REC-4"
				// below works the same way for McRecording.
				lineVal = status.Split(new char[] { '-' })[1].ToInt();
				statusEnum = StatusEnum.McConnected;
			}
			else if (status.StartsWith("REC-"))
			{
				lineVal = status.Split(new char[] { '-' })[1].ToInt();
				statusEnum = StatusEnum.McRecording;
			}

			return statusEnum;
		}

		/// <summary>
		/// Produces the stored status text for an enum. Several fax statuses come back in mixed
		/// case, which GetStatusEnumForStatus still accepts because it upper-cases. The
		/// line-bearing states return a literal "-x" placeholder, so parsing them back does not
		/// recover a line number. None and any unlisted value give an empty string.
		/// </summary>
		public static string GetStatusForStatusEnum(StatusEnum status)
		{
			string returnVal = string.Empty;

			switch (status)
			{
				case StatusEnum.FcNoDtmf:
					returnVal = "FC-NODTMF";
					break;

				case StatusEnum.FcArchive:
					returnVal = "FC-ARCHIVE";
					break;

				case StatusEnum.FcAborted:
					returnVal = "FC-ABORTED";
					break;

				case StatusEnum.FcDead:
					returnVal = "FC-DEAD";
					break;

				case StatusEnum.FcBuild:
					returnVal = "FC-BUILD";
					break;

				case StatusEnum.FcReference:
					returnVal = "FC-REFERENCE";
					break;

				case StatusEnum.FcFailed:
					returnVal = "FC-FAILED";
					break;

				case StatusEnum.FcDone:
					returnVal = "FC-DONE";
					break;

				case StatusEnum.FcPcf01:
					returnVal = "FC-PCF01";
					break;

				case StatusEnum.FcPcf02:
					returnVal = "FC-PCF02";
					break;

				case StatusEnum.FcNew:
					returnVal = "FC-NEW";
					break;

				case StatusEnum.FcResend:
					returnVal = "FC-RESEND";
					break;

				case StatusEnum.FcReady:
					returnVal = "FC-READY";
					break;

				case StatusEnum.FcDoneIncomplete:
					returnVal = "FC-DONE-Incomplete";
					break;

				case StatusEnum.FcConvertedIncomplete:
					returnVal = "FC-CONVERTED-Incomplete";
					break;

				case StatusEnum.FcRecvConvertedWErr:
					returnVal = "FC-RECVCONVERTED-WErr";
					break;

				case StatusEnum.FcConvertedWErr:
					returnVal = "FC-CONVERTED-WErr";
					break;

				case StatusEnum.McFinish:
					returnVal = "FINISH";
					break;

				case StatusEnum.AcResNew:
					returnVal = "RESNEW";
					break;

				case StatusEnum.AcNoCall:
					returnVal = "NOCALL";
					break;

				case StatusEnum.AcVmtn:
					returnVal = "VMTN";
					break;

				case StatusEnum.AcVm:
					returnVal = "VM";
					break;

				case StatusEnum.ScNew:
					returnVal = "NEW";
					break;

				case StatusEnum.AcNew:
					returnVal = "NEW";
					break;

				case StatusEnum.McNew:
					returnVal = "NEW";
					break;

				case StatusEnum.ScAborted:
					returnVal = "ABORTED";
					break;

				case StatusEnum.AcAborted:
					returnVal = "ABORTED";
					break;

				case StatusEnum.McAborted:
					returnVal = "ABORTED";
					break;

				case StatusEnum.ScReady:
					returnVal = "READY";
					break;

				case StatusEnum.AcReady:
					returnVal = "READY";
					break;

				case StatusEnum.FcSending:
					returnVal = "FaxSend-x";
					break;

				case StatusEnum.McConnected:
					returnVal = "CONN-x";
					break;

				case StatusEnum.McRecording:
					returnVal = "REC-x";
					break;

				default:
					returnVal = "";
					break;
			}

			return returnVal;
		}

		/// <summary>
		/// Turns one fax row into FaxCertDetails. A null row yields an object with only IsEmpty set
		/// to true. The string columns read through GetDbSafe must hold strings or DBNull, and the
		/// page counts become 0 when DBNull.
		/// </summary>
		private static FaxCertDetails GetFaxCertDetailsRecord(DataRow row)
		{
			var details = new FaxCertDetails();
			details.IsEmpty = true;

			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			// A TranType other than FC, FCA or FCI leaves ApplicationType at its default value.
			switch (row["TranType"].ToString())
			{
				case "FC":
					details.ApplicationType = ApplicationEnum.FaxCert;
					break;

				case "FCA":
					details.ApplicationType = ApplicationEnum.FaxCertArchive;
					break;

				case "FCI":
					details.ApplicationType = ApplicationEnum.FaxCertInbound;
					break;
			}
			details.DateSent = GetNullableDate(row["DateSent"]);
			details.DepartmentName = GetDbSafe(row["DepartmentName"], null);
			details.TeamName = GetDbSafe(row["TeamName"], null);
			details.DestinationFaxNumber = GetDbSafe(row["DestFaxNo"], null);
			details.DestinationName = GetDbSafe(row["DestName"], null);
			details.EnteredByUserId = GetDbSafe(row["DemRHA_ID"], null);
			details.PagesReceived = (row["PagesReceived"] == DBNull.Value) ? 0 : Convert.ToInt32(row["PagesReceived"]);
			details.PagesSent = (row["PagesSent"] == DBNull.Value) ? 0 : Convert.ToInt32(row["PagesSent"]);
			details.RemoteDescription = GetDbSafe(row["RemoteDescription"], null);
			details.RemoteId = GetDbSafe(row["RemoteID"], null);
			// A DBNull status becomes "Unknown". That value reaches the default branch below, so
			// TranslatedStatus is then "Unknown" as well.
			details.Status = GetDbSafe(row["Status"], "Unknown");
			details.FaxInternalStatus = GetDbSafe(row["FaxInternalStatus"], null);

			// A DBNull column stringifies to an empty string and a null reference is turned into
			// one by the concatenation, so ExtendedStatus is never null.
			details.ExtendedStatus = row["ExtendedStatus"]?.ToString() + string.Empty;
			// Matching is exact and case-sensitive against the stored text. The mixed-case cases
			// match the form GetStatusForStatusEnum writes, and any unmatched status is shown as
			// stored.
			switch (details.Status)
			{
				case "FC-NODTMF":
					details.TranslatedStatus = "New";
					break;

				case "FC-ARCHIVE":
				case "FC-REFERENCE":
					details.TranslatedStatus = "Reference";
					break;

				case "FC-FAILED":
					details.TranslatedStatus = "Unsuccessful";
					break;

				case "FC-DONE":
					details.TranslatedStatus = "Complete";
					break;

				case "FC-PCF01":
					details.TranslatedStatus = "Incomplete (PCF01)";
					break;

				case "FC-PCF02":
					details.TranslatedStatus = "Incomplete (PCF02)";
					break;

				case "FC-NEW":
					details.TranslatedStatus = "Receiving";
					break;

				case "FC-RESEND":
					details.TranslatedStatus = "Resend Pending";
					break;

				case "FC-READY":
					details.TranslatedStatus = "Ready";
					break;

				case "FC-DONE-Incomplete":
					details.TranslatedStatus = "Incomplete";
					break;

				case "FC-CONVERTED-Incomplete":
					details.TranslatedStatus = "Incomplete";
					break;

				case "FC-RECVCONVERTED-WErr":
					details.TranslatedStatus = "Received With Errors";
					break;

				case "FC-CONVERTED-WErr":
					details.TranslatedStatus = "Received With Errors";
					break;

				default:
					details.TranslatedStatus = details.Status;
					break;
			}

			details.TransactionDate = GetNullableDate(row["TranDate"]);
			// A name is built only when both parts are present. Otherwise an empty NameData is
			// used, so EnteredByName is never null. The later detail methods follow the same rule
			// for their names.
			if (!row.IsNull("FirstName") && !row.IsNull("LastName"))
			{
				details.EnteredByName = new NameData((string)row["FirstName"], (string)row["LastName"]);
			}
			else
			{
				details.EnteredByName = new NameData();
			}

			return details;
		}

		public string GetFaxInternalStatus(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetFaxInternalStatus(trackingNumber);
		}

		public DocumentDetails GetDocumentDetails(int trackingNumber, string userID)
		{
			var transactionDataAccess = new TransactionDataAccess(CurrentServer.VoicertDb);
			return transactionDataAccess.GetDocumentDetails(trackingNumber, userID);
		}

		/// <summary>
		/// Reads an auto-record call row. CallState must be a smallint column because it is unboxed
		/// as short. 0, 1, 2, 3 and 100 get labels; any other value leaves CallState unset while
		/// the fields below are still filled.
		/// </summary>
		public VoiceAutoRecordDetails GetVoiceAutoRecordDetails(int trackingNumber)
		{
			var details = new VoiceAutoRecordDetails { IsEmpty = true };

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow row = dao.GetVoiceAutoRecordDetails(trackingNumber);

			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			var callState = (short)row["CallState"];

			switch (callState)
			{
				case 0:
					details.CallState = "Initiated";
					break;

				case 1:
					details.CallState = "Call Started";
					break;

				case 2:
					details.CallState = "Recording";
					break;

				case 3:
					details.CallState = "Completed";
					break;

				case 100:
					details.CallState = "Error";
					break;
			}

			// State 0 has no caller data, so names, team, start time and ANI are read only for
			// later states, including the error state 100.
			if (callState > 0)
			{
				details.FirstName = row["FirstName"].ToString();
				details.LastName = row["LastName"].ToString();
				details.Team = row["Team"].ToString();
				details.CallStart = (DateTime)row["CallStart"];
				details.Ani = row["Ani"].ToString();

				// Only a completed call, state 3, has end and recording times. For example, a
				// recording from 10:00:00 to 10:02:30 gives 2 min 30 s. All other states get a
				// null CallEnd and a zero length.
				if (callState == 3)
				{
					details.CallEnd = (DateTime)row["CallEnd"];

					var recStart = (DateTime)row["RecordingStart"];
					var recEnd = (DateTime)row["RecordingEnd"];
					details.RecordingLength = recEnd - recStart;
				}
				else
				{
					details.CallEnd = null;
					details.RecordingLength = new TimeSpan(0);
				}
			}

			return details;
		}

		public VoiceAnywhereDetails GetVoiceAnywhereDetails(string userID, int trackingNumber)
		{
			var details = new VoiceAnywhereDetails();
			details.IsEmpty = true;

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow row = dao.GetVoiceAnywhereDetails(userID, trackingNumber);

			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			details.McoID = row["MCO_ID"].ToString();
			details.TeamName = row.IsNull("TeamName") ? null : (string)row["TeamName"];
			details.TransactionDate = (DateTime)row["TranDate"];
			// TotalLength is a whole number of seconds. For example, 125 becomes 00:02:05.
			details.TotalDuration = new TimeSpan(0, 0, 0, (int)row["TotalLength"]);
			if (!row.IsNull("FirstName") && !row.IsNull("LastName"))
			{
				details.Name = new NameData((string)row["FirstName"], (string)row["LastName"]);
			}
			else
			{
				details.Name = new NameData();
			}

			return details;
		}

		public SelfCertDetails GetSelfCertDetails(int trackingNumber)
		{
			var details = new SelfCertDetails { IsEmpty = true };

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow row = dao.GetSelfCertDetails(trackingNumber);
			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			details.Status = row["Status"].ToString();
			// Only the exact value "Y" counts as complete. Any other value, including "y" or
			// DBNull, is false.
			details.IsComplete = row["Complete"].ToString() == "Y";
			return details;
		}

		public VoiceOnDemandDetails GetVoiceOnDemandDetails(string userID, int trackingNumber)
		{
			var details = new VoiceOnDemandDetails();
			details.IsEmpty = true;

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow row = dao.GetVoiceOnDemandDetails(userID, trackingNumber);

			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			details.CallInformation = row["CallInfo"].ToString();
			details.CallType = row["CallType"].ToString();
			// The three-argument TimeSpan constructor is hours, minutes, seconds, so a raw second
			// count is put in the last slot. For example, 90 gives 00:01:30. The values pass
			// through Change.ToInt first.
			details.CallDuration = new TimeSpan(0, 0, Change.ToInt(row["CallDuration"]));
			details.RecordingLength = new TimeSpan(0, 0, Change.ToInt(row["RecordingLength"]));
			details.TeamName = row.IsNull("TeamName") ? null : (string)row["TeamName"];
			details.TransactionDate = (DateTime)row["TranDate"];
			if (!row.IsNull("FirstName") && !row.IsNull("LastName"))
			{
				details.EnteredBy = new NameData((string)row["FirstName"], (string)row["LastName"]);
			}
			else
			{
				details.EnteredBy = new NameData();
			}

			return details;
		}

		public GaltaTecDetails GetGaltaTecDetails(string userID, int trackingNumber)
		{
			var details = new GaltaTecDetails();
			details.IsEmpty = true;

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow row = dao.GetGaltaTecDetails(userID, trackingNumber);

			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			if (!row.IsNull("CaptureDate"))
			{
				details.CaptureDate = (DateTime)row["CaptureDate"];
			}
			else
			{
				details.CaptureDate = null;
			}

			details.CaptureOrigin = row["SourcePath"].ToString();
			details.PageCount = (int)row["NumPages"];
			details.DemographicUserID = row.IsNull("DemRHA_ID") ? null : (string)row["DemRHA_ID"];
			if (!row.IsNull("FirstName") && !row.IsNull("LastName"))
			{
				details.EnteredBy = new NameData((string)row["FirstName"], (string)row["LastName"]);
			}
			else
			{
				details.EnteredBy = new NameData();
			}

			return details;
		}

		public AutomatedCallDetails GetAutomatedCallDetails(string userID, int trackingNumber)
		{
			var details = new AutomatedCallDetails();
			details.IsEmpty = true;

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow row = dao.GetAutomatedCallDetails(userID, trackingNumber);

			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			details.TrackingNumber = (int)row["TrackNo"];
			details.SpeedDial = row.IsNull("SpeedDial") ? null : (string)row["SpeedDial"];
			details.McoName = row.IsNull("MCOName") ? null : (string)row["MCOName"];
			details.UserAccount = row.IsNull("UserAccount") ? null : (string)row["UserAccount"];
			// Each dated step is nullable, so a DBNull column leaves that step null instead of
			// throwing on the cast.
			details.StartDate = row.IsNull("StartDate") ? null : (DateTime?)row["StartDate"];
			details.DemographicDate = row.IsNull("DemographicInDate") ? null : (DateTime?)row["DemographicInDate"];
			details.ClinicalDate = row.IsNull("ClinicalInDate") ? null : (DateTime?)row["ClinicalInDate"];
			details.FirstOutDate = row.IsNull("FirstOutDate") ? null : (DateTime?)row["FirstOutDate"];
			details.LastOutDate = row.IsNull("LastOutDate") ? null : (DateTime?)row["LastOutDate"];
			details.ResponseDate = row.IsNull("ResponseDate") ? null : (DateTime?)row["ResponseDate"];
			details.ReplyDate = row.IsNull("ReplyDate") ? null : (DateTime?)row["ReplyDate"];
			details.FirstBackDate = row.IsNull("FirstBackDate") ? null : (DateTime?)row["FirstBackDate"];
			// The demographics and clinical names are filled independently, each falling back to
			// an empty NameData when either part is missing.
			if (!row.IsNull("DemoFirstName") && !row.IsNull("DemoLastName"))
			{
				details.DemographicsName = new NameData((string)row["DemoFirstName"], (string)row["DemoLastName"]);
			}
			else
			{
				details.DemographicsName = new NameData();
			}

			if (!row.IsNull("ClinicalFirstName") && !row.IsNull("ClinicalLastName"))
			{
				details.ClinicalName = new NameData((string)row["ClinicalFirstName"], (string)row["ClinicalLastName"]);
			}
			else
			{
				details.ClinicalName = new NameData();
			}

			return details;
		}

		public FormsDetails GetFormsDetails(string userID, int trackingNumber)
		{
			var details = new FormsDetails();
			details.IsEmpty = true;

			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			DataRow row = dao.GetFormsDetails(userID, trackingNumber);

			if (row == null)
			{
				return details;
			}

			details.IsEmpty = false;
			if (!row.IsNull("DateCreated"))
			{
				details.CreateDate = (DateTime)row["DateCreated"];
			}
			else
			{
				details.CreateDate = null;
			}

			// PageCount must be a non-null int column. FormName and Description below are simply
			// left unassigned when DBNull.
			details.PageCount = (int)row["PageCount"];
			details.DemographicUserID = row.IsNull("DemRHA_ID") ? null : (string)row["DemRHA_ID"];
			if (!row.IsNull("FirstName") && !row.IsNull("LastName"))
			{
				details.EnteredBy = new NameData((string)row["FirstName"], (string)row["LastName"]);
			}
			else
			{
				details.EnteredBy = new NameData();
			}

			if (!row.IsNull("FormName"))
			{
				details.FormName = (string)row["FormName"];
			}

			if (!row.IsNull("Description"))
			{
				details.Description = (string)row["Description"];
			}

			return details;
		}

		/// <summary>
		/// Gives the same folder as MakeTranFileName without the file name, using this instance's
		/// server.
		/// </summary>
		public string GetTransactionFilePath(int trackingNumber)
		{
			return Path.Combine(Path.Combine(GetMediaFilePath(), GetTrackingNumberFolder(trackingNumber)), trackingNumber.ToString());
		}

		/// <summary>
		/// Same layout as GetTransactionFilePath, but rooted at the VServerDb media path.
		/// </summary>
		public string GetACTransactionFilePath(int trackingNumber)
		{
			return Path.Combine(Path.Combine(GetACMediaFilePath(), GetTrackingNumberFolder(trackingNumber)), trackingNumber.ToString());
		}

		/// <summary>
		/// Defaults the extension to ".pdf", so the destination file is "&lt;tracking
		/// number&gt;.pdf".
		/// </summary>
		public void AddTransactionFileToServer(int trackingNumber, string sourceFileName)
		{
			AddTransactionFileToServer(trackingNumber, sourceFileName, ".pdf");
		}

		/// <summary>
		/// The extension is appended directly and should include its dot. The source file must
		/// exist locally, and both checks throw before anything is written.
		/// </summary>
		public void AddTransactionFileToServer(int trackingNumber, string sourceFileName, string extension)
		{
			if (string.IsNullOrEmpty(sourceFileName))
			{
				throw new ArgumentException("Source filename cannot be null or empty", "sourceFileName");
			}

			if (!File.Exists(sourceFileName))
			{
				throw new FileNotFoundException("Source file cannot be found to add to server", sourceFileName);
			}

			var mediaFilePath = GetMediaFilePath();

			var trackingSubFolder = Path.Combine(mediaFilePath, GetTrackingNumberFolder(trackingNumber));

			var destFolder = Path.Combine(trackingSubFolder, trackingNumber.ToString());

			var destFileName = Path.Combine(destFolder, trackingNumber.ToString() + extension);

			// A media root visible as a local or network directory is written with a plain copy.
			// Otherwise the file goes over FTP to the server's address.
			if (Directory.Exists(mediaFilePath))
			{
				if (!Directory.Exists(destFolder))
				{
					Directory.CreateDirectory(destFolder);
				}

				// File.Copy without the overwrite flag throws if the destination file already
				// exists.
				File.Copy(sourceFileName, destFileName);
			}
			else
			{
				var ftp = new FTP(CurrentServer);

				// Drive prefixes are renamed and backslashes turned into slashes to form an FTP
				// path. For example, "D:\Media\123000" becomes "DRoot/Media/123000". Only C and D
				// drives are rewritten.
				trackingSubFolder = trackingSubFolder.Replace("D:", "DRoot").Replace("C:", "CRoot").Replace("d:", "DRoot").Replace("c:", "CRoot").Replace("\\", "/");
				// The thousands folder is created when it is absent, and then the tracking-number
				// folder is created when that is absent.
				if (!ftp.DirExists(string.Format("ftp://{0}/{1}", ftp.IPAddress, trackingSubFolder)))
				{
					ftp.CreateDirectory(trackingSubFolder);
				}
				if (!ftp.DirExists(string.Format("ftp://{0}/{1}/{2}", ftp.IPAddress, trackingSubFolder, trackingNumber)))
				{
					ftp.CreateDirectory(string.Format("{0}/{1}", trackingSubFolder, trackingNumber));
				}

				// The uploaded file is named "<tracking number><extension>" inside the
				// tracking-number folder, matching the local-copy layout.
				var ftpDestFile = string.Format("ftp://{0}/{1}/{2}/{3}{4}", ftp.IPAddress, trackingSubFolder, trackingNumber, trackingNumber, extension);
				// The upload is tried up to seven times, one second apart. Any exception leads to
				// another attempt, the exception from the seventh attempt is rethrown, and the
				// first success ends the loop.
				for (var attempt = 0; attempt < 7; attempt++)
				{
					try
					{
						ftp.Upload(sourceFileName, ftpDestFile);
					}
					catch
					{
						if (attempt == 6)
						{
							throw;
						}
						System.Threading.Thread.Sleep(1000);
						continue;
					}
					break;
				}
			}
		}

		public string GetTeamCreator(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetTeamCreator(trackingNumber);
		}

		public string GetTransactionUserID(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetTransactionUserID(trackingNumber);
		}

		/// <summary>
		/// Static form taking a connection string, for callers without a Server.
		/// </summary>
		public static string GetTransactionUserID(int trackingNumber, string connectionString)
		{
			var dao = new TransactionDataAccess(connectionString);
			return dao.GetTransactionUserID(trackingNumber);
		}

		public string GetTransactionStatus(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.GetTransactionStatus(trackingNumber);
		}

		/// <summary>
		/// AudioDischarge, AudioImport, AudioFaceToFace and Document are not in this list and
		/// return false, as do all other unlisted values.
		/// </summary>
		public bool IsTransactionTypeAudio(ApplicationEnum tranType)
		{
			switch (tranType)
			{
				case ApplicationEnum.VoiceOnDemand:
				case ApplicationEnum.AutomatedCall:
				case ApplicationEnum.MonitoredCall:
				case ApplicationEnum.AllCallMonitoring:
				case ApplicationEnum.AllCallOnDemand:
				case ApplicationEnum.VoiCentral:
					return true;

				default:
					return false;
			}
		}

		/// <summary>
		/// Returns a date rather than a flag. How null is used is decided by the data-access query.
		/// </summary>
		public DateTime? IsTransactionArchived(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.IsTransactionArchived(trackingNumber);
		}

		public bool IsTransactionArchiveOnHold(int trackingNumber)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			return dao.IsTransactionArchiveOnHold(trackingNumber);
		}

		public void SetUserID(int trackingNumber, string userID)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			dao.SetUserID(trackingNumber, userID);
		}

		public void SetTeamID(int trackingNumber, string teamID)
		{
			var dao = new TransactionDataAccess(CurrentServer.VoicertDb);
			dao.SetTeamID(trackingNumber, teamID);
		}

		/// <summary>
		/// Treats both DBNull and a null reference as no date. Any other value must be a boxed
		/// DateTime.
		/// </summary>
		private static DateTime? GetNullableDate(object o)
		{
			if (o == DBNull.Value || o == null) return null;
			return (DateTime)o;
		}

		/// <summary>
		/// Only DBNull is replaced by the default. A non-string value throws InvalidCastException
		/// on the cast, and a null reference passes through as null.
		/// </summary>
		private static string GetDbSafe(object o, string defaultValue)
		{
			if (o == DBNull.Value) return defaultValue;
			return (string)o;
		}

		/// <summary>
		/// Null or empty strings become DBNull, and other strings are trimmed. A whitespace-only
		/// string is not empty here, so it becomes "" rather than DBNull.
		/// </summary>
		private static object DBSafe(string s)
		{
			if (string.IsNullOrEmpty(s)) return DBNull.Value;
			return s.Trim();
		}

		private static object DBSafe(char c)
		{
			// A whitespace character, such as a space or tab, becomes DBNull.
			if (c.ToString().Trim() == "") return DBNull.Value;
			return c;
		}

		private static object DBSafe(DateTime d)
		{
			// Zero ticks is DateTime.MinValue, which is stored as DBNull.
			if (d.Ticks == 0) return DBNull.Value;
			return d;
		}

		/// <summary>
		/// Dispatches on the runtime type to the typed overloads so the same empty-value rules
		/// apply to boxed values. Types not listed are returned unchanged.
		/// </summary>
		private static object DBSafe(object o)
		{
			if (o == null) return DBNull.Value;
			if (o.GetType() == typeof(int?)) return ((int?)o).Value;
			if (o.GetType() == typeof(int)) return (int)o;
			if (o.GetType() == typeof(string)) return DBSafe((string)o);
			if (o.GetType() == typeof(char)) return DBSafe((char)o);
			if (o.GetType() == typeof(DateTime)) return DBSafe((DateTime)o);
			if (o.GetType() == typeof(Guid)) return DBSafe((Guid)o);
			return o;
		}

		private static object DBSafe(Guid g)
		{
			// Guid.Empty counts as no value and becomes DBNull.
			if (g == Guid.Empty) return DBNull.Value;
			return g;
		}

		public int GetBundleWithTrackingNumber(int trackingNumber)
		{
			var transactionDataAccess = new TransactionDataAccess(CurrentServer.VoicertDb);
			return transactionDataAccess.GetBundleWithTrackingNumber(trackingNumber);
		}

		/// <summary>
		/// Returns null when the data-access layer reports no split parent for the child tracking
		/// number.
		/// </summary>
		public int? GetTransactionSplitParent(int childTrackingNumber)
		{
			var transactionDataAccess = new TransactionDataAccess(CurrentServer.VoicertDb);
			return transactionDataAccess.GetTransactionSplitParent(childTrackingNumber);
		}
	}
}
