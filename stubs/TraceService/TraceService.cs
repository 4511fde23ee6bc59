// Stand-in for the TraceService web service that the voice client (010 MelmeTia) calls.
// The real server can't be had; this one answers every call from the data files in its data
// folder (the host's data-folder argument, else the DataFolder setting in site/Web.config, else site/App_Data).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Web;
using System.Web.Configuration;
using System.Web.Services;
using System.Xml.Linq;
using LandaRen.Core.Flags.DataAccess;
using LandaRen.Core.Servers;
using LandaRen.TraceVoice.Lib.ServiceObjects;
using LandaRen.TraceVoice.Lib.Utilities;

namespace TraceServiceStub
{
    [WebService(Namespace = "http://services.example/TraceService")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    public class TraceService : WebService
    {
        private static readonly object StoreLock = new object();

        internal static string DataFolder
        {
            get
            {
                string folder = (string)AppDomain.CurrentDomain.GetData("DataFolder") ?? WebConfigurationManager.AppSettings["DataFolder"];
                return string.IsNullOrEmpty(folder) ? HttpRuntime.AppDomainAppPath + "App_Data" : folder;
            }
        }

        private static XElement Load(string name)
        {
            return XDocument.Load(Path.Combine(DataFolder, name)).Root;
        }

        private static string Attr(XElement e, string name, string fallback = "")
        {
            return (string)e.Attribute(name) ?? fallback;
        }

        private static XElement FindUser(XElement users, string userID)
        {
            return users.Elements("user").FirstOrDefault(u => string.Equals(Attr(u, "id"), userID, StringComparison.OrdinalIgnoreCase));
        }

        [WebMethod]
        public byte[] Login(string userID, string passphrase)
        {
            string id = Encryption.DecryptString(userID);
            string phrase = Encryption.DecryptString(passphrase);
            var response = new LoginResponse { UserID = id };
            XElement user = FindUser(Load("users.xml"), id);
            if (user == null)
            {
                response.ErrorMessage = "Unknown user.";
            }
            else
            {
                response.IsValidUser = true;
                response.IsActiveUser = Attr(user, "active", "true") == "true";
                response.IsAuthenticated = Attr(user, "passphrase") == phrase;
                if (!response.IsAuthenticated)
                    response.ErrorMessage = "The pass phrase is not correct.";
                else if (!response.IsActiveUser)
                    response.ErrorMessage = "The account is not active.";
            }
            if (response.IsAuthenticated && response.IsActiveUser)
            {
                response.UserMustChangePassword = Attr(user, "mustChange") == "true";
                response.UserHomeTeam = Attr(user, "homeTeam");
                response.UserFullName = Attr(user, "fullName");
                response.UserEmail = Attr(user, "email");
                response.DomainLogon = Attr(user, "domainLogon");
                var settings = WebConfigurationManager.AppSettings;
                response.FTPServerIPAddress = settings["FtpServer"];
                response.FTPUserName = settings["FtpUserName"];
                response.FTPPassword = settings["FtpPassword"];
                response.FTPPort = int.Parse(settings["FtpPort"] ?? "21", CultureInfo.InvariantCulture);
                response.RestUploadEnabled = Attr(user, "restUpload") == "true";
                response.RestServiceUrl = OwnUrl("Upload.ashx");
                var flags = new FlagDataSet.ApplicationFlagsDataTable();
                foreach (XElement flag in Load("flags.xml").Elements("flag")
                    .Where(f => Attr(f, "owner") == id || Attr(f, "owner") == response.UserHomeTeam))
                {
                    var row = (FlagDataSet.ApplicationFlagsRow)flags.NewRow();
                    row.FlagName = Attr(flag, "name");
                    row.Value_1 = Attr(flag, "value");
                    flags.Rows.Add(row);
                }
                response.UserAndTeamFlags = flags;
            }
            return Encryption.EncryptBytes(Encryption.SerializeObject(response));
        }

        private string OwnUrl(string page)
        {
            Uri url = Context.Request.Url;
            return url.Scheme + "://" + url.Authority + VirtualPathUtility.ToAbsolute("~/" + page);
        }

        [WebMethod]
        public byte[] GetServerInfo(string userID)
        {
            FindKnownUser(Encryption.DecryptString(userID));
            // The real server fills the record from its database, which is not here: the fields
            // named in server.xml are set directly.
            var server = (Server)FormatterServices.GetUninitializedObject(typeof(Server));
            foreach (XAttribute value in Load("server.xml").Attributes())
            {
                FieldInfo field = typeof(Server).GetField(value.Name.LocalName, BindingFlags.Instance | BindingFlags.NonPublic);
                field.SetValue(server, Convert.ChangeType(value.Value, field.FieldType, CultureInfo.InvariantCulture));
            }
            return Encryption.EncryptBytes(Encryption.SerializeObject(server));
        }

        private static XElement FindKnownUser(string userID)
        {
            XElement user = FindUser(Load("users.xml"), userID);
            if (user == null)
                throw new ArgumentException("Unknown user " + userID);
            return user;
        }

        [WebMethod]
        public StandardFields GetStandardFields(string homeTeam)
        {
            string team = Encryption.DecryptString(homeTeam);
            var result = new StandardFields { Succeeded = true };
            XElement set = Load("fields.xml").Elements("standard").FirstOrDefault(s => Attr(s, "team") == team)
                ?? Load("fields.xml").Elements("standard").First(s => Attr(s, "team") == "*");
            foreach (XElement f in set.Elements("field"))
                result.Fields.Add(new StandardField { FieldID = (int)f.Attribute("id"), Description = Attr(f, "description"), Required = Attr(f, "required") == "true", SavedValue = "" });
            return result;
        }

        [WebMethod]
        public CustomFields GetCustomFields(string userID)
        {
            XElement user = FindKnownUser(Encryption.DecryptString(userID));
            var result = new CustomFields { Succeeded = true };
            foreach (XElement f in Load("fields.xml").Elements("custom").Elements("field")
                .Where(f => Attr(f.Parent, "team") == "*" || Attr(f.Parent, "team") == Attr(user, "homeTeam")))
            {
                var items = f.Elements("item").Select(i => i.Value).ToList();
                result.Fields.Add(new CustomField
                {
                    FieldID = (int)f.Attribute("id"),
                    FieldName = Attr(f, "name"),
                    FieldType = Attr(f, "type"),
                    DefaultValue = Attr(f, "default"),
                    SavedValue = "",
                    Required = Attr(f, "required") == "true",
                    ComboItems = items.Count > 0 ? items : null
                });
            }
            return result;
        }

        [WebMethod]
        public string[] GetInsuranceValues(string userID)
        {
            FindKnownUser(Encryption.DecryptString(userID));
            return Load("insurance.xml").Elements("payer").Select(p => p.Value).ToArray();
        }

        [WebMethod]
        public string GetUserSession(string userID)
        {
            FindKnownUser(Encryption.DecryptString(userID));
            return Encryption.EncryptString(Guid.NewGuid().ToString("N"));
        }

        [WebMethod]
        public bool ChangePassphrase(string userID, string currentPassphrase, string newPassphrase)
        {
            string id = Encryption.DecryptString(userID);
            lock (StoreLock)
            {
                string path = Path.Combine(DataFolder, "users.xml");
                XDocument doc = XDocument.Load(path);
                XElement user = FindUser(doc.Root, id);
                if (user == null || Attr(user, "passphrase") != Encryption.DecryptString(currentPassphrase))
                    return false;
                user.SetAttributeValue("passphrase", Encryption.DecryptString(newPassphrase));
                user.SetAttributeValue("mustChange", "false");
                doc.Save(path);
                return true;
            }
        }

        [WebMethod]
        public byte[] PatientSearch(string lastName, string firstName, string accountNumber, string mrn, string dateOfBirth, string insuranceID, string payer, string userID)
        {
            FindKnownUser(Encryption.DecryptString(userID));
            var terms = new Dictionary<string, string>
            {
                { "lastName", Encryption.DecryptString(lastName) },
                { "firstName", Encryption.DecryptString(firstName) },
                { "accountNumber", Encryption.DecryptString(accountNumber) },
                { "mrn", Encryption.DecryptString(mrn) },
                { "dateOfBirth", Encryption.DecryptString(dateOfBirth) },
                { "insuranceID", Encryption.DecryptString(insuranceID) },
                { "payer", Encryption.DecryptString(payer) }
            };
            PatientSearchItem[] found = Load("patients.xml").Elements("patient")
                .Where(p => terms.All(t => string.IsNullOrEmpty(t.Value) || Attr(p, t.Key).StartsWith(t.Value, StringComparison.OrdinalIgnoreCase)))
                .Select(p => new PatientSearchItem(Attr(p, "hl7VisitID"), Attr(p, "visitID"), Attr(p, "lastName"), Attr(p, "firstName"),
                    Attr(p, "accountNumber"), Attr(p, "mrn"), Attr(p, "dateOfBirth"), Attr(p, "admitDate"),
                    Attr(p, "payer"), Attr(p, "insuranceID"), Attr(p, "siteID"), Attr(p, "patientType")))
                .ToArray();
            return Encryption.EncryptBytes(Encryption.SerializeObject(found));
        }

        [WebMethod]
        public byte[] GetNotificationList(string userID)
        {
            XElement user = FindKnownUser(Encryption.DecryptString(userID));
            var response = new NotificationResponse();
            XElement notifications = Load("notifications.xml");
            NotificationItem UserItem(XElement member) => new NotificationItem(Attr(member, "id"), Attr(member, "name"), "", Attr(user, "homeTeam"), "");
            foreach (XElement group in notifications.Elements("group"))
            {
                var item = new NotificationItem("", Attr(group, "name"), Attr(group, "id"), Attr(user, "homeTeam"), "");
                foreach (XElement member in group.Elements("user"))
                    item.GroupUsers.Add(UserItem(member));
                response.NotificationsList.Add(item);
            }
            // Users who can be notified on their own follow the groups.
            foreach (XElement member in notifications.Elements("user"))
                response.NotificationsList.Add(UserItem(member));
            return Encryption.EncryptBytes(Encryption.SerializeObject(response));
        }

        [WebMethod]
        public string GetNewTrackingNumber(string userID, int serverID)
        {
            FindKnownUser(Encryption.DecryptString(userID));
            lock (StoreLock)
            {
                string path = Path.Combine(DataFolder, "tracking-counter.txt");
                long next = (File.Exists(path) ? long.Parse(File.ReadAllText(path).Trim(), CultureInfo.InvariantCulture) : 0) + 1;
                File.WriteAllText(path, next.ToString(CultureInfo.InvariantCulture));
                return Encryption.EncryptString(serverID.ToString("00", CultureInfo.InvariantCulture) + next.ToString("0000000", CultureInfo.InvariantCulture));
            }
        }

        [WebMethod]
        public RecordingData SaveRecordingData(RecordingData recordingData)
        {
            FindKnownUser(recordingData.UserID);
            recordingData.Succeeded = !recordingData.StandardFieldsList.MissingRequiredFields && !recordingData.CustomFieldsList.MissingRequiredFields
                && !string.IsNullOrEmpty(recordingData.TrackNo);
            if (!recordingData.Succeeded)
            {
                recordingData.ErrorCode = "MissingRequiredFields";
                return recordingData;
            }
            string folder = Path.Combine(DataFolder, "recordings");
            Directory.CreateDirectory(folder);
            recordingData.SavedToServer = true;
            var serializer = new System.Xml.Serialization.XmlSerializer(typeof(RecordingData));
            lock (StoreLock)
            {
                using (var stream = File.Create(Path.Combine(folder, recordingData.TrackNo + ".xml")))
                    serializer.Serialize(stream, recordingData);
            }
            return recordingData;
        }

        [WebMethod]
        public DataSet GetRecentRecordings(string transactionType, int numberOfItemsToFetch, string userID)
        {
            var table = new DataTable("Recordings");
            table.Columns.Add("TrackNo");
            table.Columns.Add("UserID");
            table.Columns.Add("TransactionType");
            table.Columns.Add("CreatedDate", typeof(DateTime));
            table.Columns.Add("Duration");
            table.Columns.Add("VisitID");
            table.Columns.Add("Comment");
            string folder = Path.Combine(DataFolder, "recordings");
            var serializer = new System.Xml.Serialization.XmlSerializer(typeof(RecordingData));
            var saved = new List<RecordingData>();
            if (Directory.Exists(folder))
                foreach (string file in Directory.GetFiles(folder, "*.xml"))
                    using (var stream = File.OpenRead(file))
                        saved.Add((RecordingData)serializer.Deserialize(stream));
            foreach (RecordingData r in saved
                .Where(r => r.UserID == userID && (string.IsNullOrEmpty(transactionType) || r.TransactionType == transactionType))
                .OrderByDescending(r => r.CreatedDate).Take(numberOfItemsToFetch))
                table.Rows.Add(r.TrackNo, r.UserID, r.TransactionType, r.CreatedDate, r.Duration, r.VisitID, r.Comment);
            var dataSet = new DataSet("RecentRecordings");
            dataSet.Tables.Add(table);
            return dataSet;
        }
    }

    /// <summary>
    /// Takes the REST upload (a file POSTed as multipart form data) into the uploads folder.
    /// </summary>
    public class UploadHandler : IHttpHandler
    {
        public bool IsReusable { get { return true; } }

        public void ProcessRequest(HttpContext context)
        {
            string folder = Path.Combine(TraceService.DataFolder, "uploads");
            Directory.CreateDirectory(folder);
            foreach (string key in context.Request.Files)
            {
                HttpPostedFile file = context.Request.Files[key];
                file.SaveAs(Path.Combine(folder, Path.GetFileName(file.FileName)));
            }
            context.Response.StatusCode = context.Request.Files.Count > 0 ? 200 : 400;
        }
    }
}
