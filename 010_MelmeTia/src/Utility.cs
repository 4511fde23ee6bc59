/*
 * Collects shared helpers for the desktop client: folder properties under the machine-wide
 * application data folder, display-name and CSV formatting, encrypted object persistence, and
 * setup of the web service client and file uploads. The archive, disclaimer and users folders all
 * derive from AppDirectory, and every folder property creates its folder if missing on each read,
 * so callers can use the returned DirectoryInfo without checking that it exists.
 * GetWebServiceInstance and SetAutoUpdaterSettings read the same settings to pick a service URL,
 * while SendFileToServer chooses between REST and FTP upload. Diagnostic messages from several
 * methods go through AddToDiagnosticsLog into diagnostics.txt in AppDirectory.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;
using System.Windows.Forms;
using TraceVoiceSettings;
using AutoLib;
using LandaRen.Core;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.Utilities;
using MelmeTia.localhost;
using Logging = LandaRen.TraceVoice.Lib.Logging;

namespace MelmeTia
{
    public static class Utility
    {
        #region Constructors

        #endregion

        #region Constants

        

        #region AppFolders

        /// <summary>
        /// Folder names below AppDirectory, combined by ArchiveDirectory and DisclaimerDirectory.
        /// </summary>
        public const string ARCHIVE_FOLDER_NAME = "Archive";
        public const string DISCLAIMER_FOLDER_NAME = "Disclaimers";
        
        
        /// <summary>
        /// Shown by ExportCalls when there is nothing to export; PUBLIC_APP_FOLDER_NAME is the
        /// folder that AppDirectory creates under the common application data path.
        /// </summary>
        public const string NO_RECORDINGS = "No Recordings";
        public const string PUBLIC_APP_FOLDER_NAME = "TraceVoice";

        #endregion
        #region Tooltips

        public const string DEVICE_REMINDER_TEXT = "We have detected and logged that your recording device has been unplugged. Please plug the device back into the USB port first then click 'OK'.";
        public const string RECORDING_REMINDER_TEXT = "You are currently recording but no audio has been detected for some time.";
        public const string REQUIRED_FIELDS_MISSING = "Required fields missing or invalid data entered.";

        #endregion

        #endregion

        #region Properties

        /// <summary>
        /// Resolves to the TraceVoice folder under the machine-wide common application data path
        /// rather than the user profile, so every Windows account on the machine shares it. The
        /// directory is checked and created on every read, so each access touches the file system.
        /// </summary>
        public static DirectoryInfo AppDirectory
        {
            get
            {
                string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),PUBLIC_APP_FOLDER_NAME);
                
                if(!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                return new DirectoryInfo(path);
            }

        }

        public static DirectoryInfo ArchiveDirectory
        {
            get
            {
                string path = Path.Combine(AppDirectory.FullName, ARCHIVE_FOLDER_NAME);

                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                return new DirectoryInfo(path);
            }

        }

        /// <summary>
        /// Works like ArchiveDirectory, but combines the folder name with AppDirectory's string
        /// form instead of its FullName.
        /// </summary>
        public static DirectoryInfo DisclaimerDirectory
        {
            get
            {
                string path = Path.Combine(AppDirectory?.ToString() + string.Empty,DISCLAIMER_FOLDER_NAME);

                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                return new DirectoryInfo(path);
            }

        }

        /// <summary>
        /// Gives each Windows account its own folder, AppDirectory\Users\&lt;login&gt;, with the
        /// login taken from Environment.UserName.
        /// </summary>
        public static DirectoryInfo UsersDirectory
        {
            get
            {
                string path = Path.Combine(Path.Combine(AppDirectory.FullName,"Users"), Environment.UserName);

                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                return new DirectoryInfo(path);
            }

        }

        #endregion

        #region Static Methods

        /// <summary>
        /// The log path is built fresh on each call, which also makes sure AppDirectory exists
        /// before anything is written.
        /// </summary>
        public static void AddToDiagnosticsLog(string textToLog)
        {
            var diagnosticLogFilePath = Path.Combine(AppDirectory.FullName, "diagnostics.txt");

            // The instance is discarded; only its construction with the path runs before the
            // static append call.
            new Logging(diagnosticLogFilePath);

            Logging.AddToDiagnosticLog(textToLog);
        }

        /// <summary>
        /// Returns false when either the standard or the custom field list reports missing required
        /// fields. Both lists are consulted, and a null argument throws NullReferenceException.
        /// </summary>
        public static bool CheckRecordingDataIsValid(RecordingData recordingDataObject)
        {
            bool result = true;

            if (recordingDataObject.StandardFieldsList.MissingRequiredFields)
            {
                result = false;
            }

            if (recordingDataObject.CustomFieldsList.MissingRequiredFields)
            {
                result = false;
            }

            return result;
        }

        // ReSharper disable once FunctionComplexityOverflow
        public static string DisplayName(object firstName, object lastName, bool isUpperLastName)
        {
            // Convert.ToString turns null and DBNull into an empty string, so database values can
            // be passed in directly. Both names empty gives "---", one name alone gives that name,
            // and both give "Last, First". The last name is upper-cased when isUpperLastName is
            // set, and every result passes through SetLength. Example: ("Ann", "Lee", true) gives
            // "LEE, Ann".
            var fName = Convert.ToString(firstName);
            var lName = Convert.ToString(lastName);

            if (string.IsNullOrEmpty(fName) && string.IsNullOrEmpty(lName))
            {
                return "---";
            }

            if (!string.IsNullOrEmpty(fName) && string.IsNullOrEmpty(lName))
            {
                return SetLength(fName);
            }

            if (string.IsNullOrEmpty(fName) && !string.IsNullOrEmpty(lName))
            {
                return SetLength(isUpperLastName ? lName.ToUpperInvariant() : lName);
            }

            // The 27-character cap applies to the combined text, so a long last name can cut off
            // the first name after the comma.
            return isUpperLastName ? SetLength(lName.ToUpperInvariant() + ", " + fName) : SetLength(lName + ", " + fName);

        }
        
        /// <summary>
        /// Writes the recent recordings (the rows of the first table) to a CSV file the user picks.
        /// </summary>
        public static void ExportCalls(DataSet dataSet)
        {
            // A null set, a set with no tables or an empty first table all show NO_RECORDINGS with
            // APPLICATION_NAME as the caption. Only the first table is ever exported.
            if (dataSet == null || dataSet.Tables.Count == 0 || dataSet.Tables[0].Rows.Count == 0)
            {
                MessageBox.Show(NO_RECORDINGS, APPLICATION_NAME);
                return;
            }

            using (var saveFileDialog = new SaveFileDialog { Title = "Export Recordings", Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*", FileName = "Recordings.csv" })
            {
                // Cancelling the dialog writes no file and adds no log entry.
                if (saveFileDialog.ShowDialog() != DialogResult.OK)
                {
                    return;
                }

                DataTable table = dataSet.Tables[0];
                // Passing false for append replaces any existing file at the chosen path.
                using (var writer = new StreamWriter(saveFileDialog.FileName, false))
                {
                    // Writes a header line of column names, then one line per row in table order.
                    // Each value goes through CsvValue, and DBNull cells become empty fields
                    // through Convert.ToString.
                    writer.WriteLine(string.Join(",", table.Columns.Cast<DataColumn>().Select(column => CsvValue(column.ColumnName))));
                    foreach (DataRow row in table.Rows)
                    {
                        writer.WriteLine(string.Join(",", row.ItemArray.Select(value => CsvValue(Convert.ToString(value)))));
                    }
                }
                // Logged after the writer is disposed, so the file has been flushed and closed by
                // then.
                AddToDiagnosticsLog("Finished ExportCalls " + table.Rows.Count + " recordings to:" + saveFileDialog.FileName);
            }
        }

        /// <summary>
        /// Fixed fallback URL, used last in the URL lookup of GetWebServiceInstance and
        /// SetAutoUpdaterSettings.
        /// </summary>
        public static string GetDefaultHostedWebServiceUrl()
        {
            return "http://upload.example/TraceVoiceServices/TraceService.asmx";
        }

        /// <summary>
        /// Reverses SaveObjectToFile: the file is decrypted with the key object from
        /// Encryption.GetKey and then deserialized with BinaryFormatter, so it must have been
        /// written by SaveObjectToFile with the same key. A missing file throws from FileMode.Open,
        /// and the caller receives a plain object that it has to cast.
        /// </summary>
        public static object GetObjectFromFile(string filePath)
        {
            object obj = null;

            using (FileStream fileStream =  File.Open(filePath, FileMode.Open, FileAccess.Read))
            {
                using (var cryptoStream = new CryptoStream(fileStream, Encryption.GetKey().CreateDecryptor(), CryptoStreamMode.Read))
                {
                    var formatter = new BinaryFormatter();
                    obj = formatter.Deserialize(cryptoStream);
                }

                fileStream.Close();
            }

            return obj;
        }

        public static string GetStandardFieldSavedValue(StandardField[] standardFieldsCollection, StandardFieldEnum fieldEnumValue)
        {
            // Compares the enum's integer value against FieldID and returns the SavedValue of the
            // first match, or an empty string when nothing matches. The array must not be null.
            var result = standardFieldsCollection.Where(field => field.FieldID == (int) fieldEnumValue);

            if (!result.Any())
            {
                return string.Empty;
            }

            return result.First().SavedValue;
        }

        /// <summary>
        /// Builds the web service client once and caches it in serviceInstance. Later calls return
        /// the same object without rereading settings, so changed proxy or URL settings take effect
        /// only in a new process.
        /// </summary>
        public static TraceService GetWebServiceInstance()
        {
            if (serviceInstance != null)
            {
                return serviceInstance;
            }

            serviceInstance = new TraceService();

            var settingsMgr = new SettingsManager(SettingsManager.AppSettingsPath);
            // ReSharper disable once InconsistentNaming
            var proxyType = (ProxyEnum) settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyType.ToString(), (int) ProxyEnum.Default);

            // With the Default proxy type, no Proxy is assigned here and only the URL is set.
            if (proxyType != ProxyEnum.Default)
            {
                // Change the Webservice reference to add Proxy Support

                if (proxyType == ProxyEnum.Custom)
                {
                    // For Custom, the server, user name and password are each loaded from settings
                    // only while their static field is still empty. The stored user name and
                    // password are decrypted with Encryption.DecryptString.
                    if (string.IsNullOrEmpty(proxyServer))
                    {
                        proxyServer = settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyServerName.ToString(), string.Empty);
                    }

                    if (string.IsNullOrEmpty(userName))
                    {
                        userName = Encryption.DecryptString(settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyUserName.ToString(), string.Empty));
                    }

                    if (string.IsNullOrEmpty(password))
                    {
                        password = Encryption.DecryptString(settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyPassword.ToString(), string.Empty));
                    }
                }
                // ReSharper disable once InconsistentNaming
                else if (proxyType == ProxyEnum.CustomAnonymousProxy)
                {
                    // Anonymous custom proxy: the server comes from settings, and the credentials
                    // are cleared so the check below falls back to default credentials.
                    proxyServer = settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyServerName.ToString(), string.Empty);
                    userName = string.Empty;
                    password = string.Empty;
                }

// ReSharper disable once UseObjectOrCollectionInitializer
                var proxyObject = proxyServer.Length > 0
                                      ? new WebProxy(proxyServer, true)
                                      : WebProxy.GetDefaultProxy();


                // With an empty server name, the proxy comes from WebProxy.GetDefaultProxy; a
                // named server gets a WebProxy that bypasses local addresses. Explicit credentials
                // are used only when both user name and password are non-empty; otherwise the
                // process's default credentials go to the proxy.
                var networkCred = userName.Length > 0 && password.Length > 0
                                      ? new NetworkCredential(userName, password)
                                      : (NetworkCredential) CredentialCache.DefaultCredentials;

                if (networkCred != null)
                {
                    proxyObject.Credentials = networkCred;
                }

                serviceInstance.Proxy = proxyObject;
            }

            // URL precedence: the user-level LocalWebServiceUrl first, then the application-level
            // HostedWebServiceUrl, with GetDefaultHostedWebServiceUrl as that setting's default.
            var url = settingsMgr.GetSetting(UserSettingsEnum.LocalWebServiceUrl.ToString(), string.Empty);

            // if THIS value is blank, check the APP setting value:
            if (string.IsNullOrEmpty(url))
            {
                url = settingsMgr.GetSetting(ApplicationSettingsEnum.HostedWebServiceUrl.ToString(), Utility.GetDefaultHostedWebServiceUrl());
            }

            serviceInstance.Url = url;
            AddToDiagnosticsLog("Finished GetWebServiceInstance serviceInstance.Url set to:" + serviceInstance.Url);
            return serviceInstance;
        }

        /// <summary>
        /// Mirror of GetObjectFromFile: FileMode.Create overwrites any existing file, and the
        /// object is serialized through an encrypting CryptoStream. Disposing the CryptoStream
        /// writes the final padded block before the file is closed.
        /// </summary>
        public static void SaveObjectToFile(string filePath, object objectToSave)
        {
          
           
            using (FileStream fileStream = File.Open(filePath, FileMode.Create, FileAccess.Write))
            {
                using (var cryptoStream = new CryptoStream(fileStream, Encryption.GetKey().CreateEncryptor(), CryptoStreamMode.Write))
                {
                    var formatter = new BinaryFormatter();

                    formatter.Serialize(cryptoStream, objectToSave);
                }

                fileStream.Close();
            }
        }

        
        /// <summary>
        /// Writes tracevoice.dat in AppDirectory for the AutoLib updater, using the same URL
        /// precedence as GetWebServiceInstance and passing serverID through unchanged. Any
        /// exception is logged and swallowed, so callers never see a failure.
        /// </summary>
        public static void SetAutoUpdaterSettings(int serverID)
        {
            try
            {
                SettingsManager settingsMgr = new SettingsManager(SettingsManager.AppSettingsPath);

                string remoteFileUrl = settingsMgr.GetSetting(UserSettingsEnum.LocalWebServiceUrl.ToString(), String.Empty);
                if (string.IsNullOrEmpty(remoteFileUrl))
                {
                    remoteFileUrl = settingsMgr.GetSetting(ApplicationSettingsEnum.HostedWebServiceUrl.ToString(), Utility.GetDefaultHostedWebServiceUrl());
                }
                // Unlike GetWebServiceInstance, this reads the proxy server and credentials for
                // every proxy type.
                ProxyEnum proxyType = (ProxyEnum)settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyType.ToString(), (int)ProxyEnum.Default);
                string proxyServer = settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyServerName.ToString(), String.Empty);
                string userName = Encryption.DecryptString(settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyUserName.ToString(), String.Empty));
                string password = Encryption.DecryptString(settingsMgr.GetSetting(ApplicationSettingsEnum.ProxyPassword.ToString(), String.Empty));

                // setAsDefaultProxy stays true for every proxy type except Custom and
                // CustomAnonymousProxy.
                bool setAsDefaultProxy = true;
                if (proxyType == ProxyEnum.Custom || proxyType == ProxyEnum.CustomAnonymousProxy)
                {
                    setAsDefaultProxy = false;
                }

                string clientDataFilePath = Path.Combine(AppDirectory.FullName, "tracevoice.dat");
                AutoLib.Utilities.CreateClientDataFile(remoteFileUrl, serverID, proxyServer, userName, password,
                                        setAsDefaultProxy, clientDataFilePath);

            }
            catch (Exception exception)
            {
                AddToDiagnosticsLog("ERROR Inside SetAutoUpdaterSettings():" + exception);
             }
        }

        /// <summary>
        /// Starts from the FormUser's FTP values, which application-setting overrides can replace,
        /// and then sends the file by REST or by FTP.
        /// </summary>
        public static void SendFileToServer(string fileToSend, FormUser formUserObject)
        {
            SettingsManager settingsMgr = new SettingsManager(SettingsManager.AppSettingsPath);

            string ftpServer = settingsMgr.GetSetting(ApplicationSettingsEnum.FTPIPAddressOverride.ToString(), string.Empty);
            string ftpUserName = settingsMgr.GetSetting(ApplicationSettingsEnum.FTPUsernameOverride.ToString(), string.Empty);
            string ftpUserPassword = settingsMgr.GetSetting(ApplicationSettingsEnum.FTPPasswordOverride.ToString(), string.Empty);
            int ftpPort = settingsMgr.GetSetting(ApplicationSettingsEnum.FTPPortOverride.ToString(), 0);

            string serverAddress = formUserObject.FTPServerIPAddress;
            string serverUserName = formUserObject.FTPUserName;
            string serverPassword = formUserObject.FTPPassword;
            int serverPort = formUserObject.FTPPort;

            // The address override gates the user name and password overrides, which are
            // decrypted, whereas the FormUser values are used as they are. The port override is
            // independent and applies only when above zero. Example: with an override address, no
            // override user and port 0, the upload goes to the override address using the
            // FormUser's user name, password and port.
            if (!String.IsNullOrEmpty(ftpServer))
            {
                serverAddress = ftpServer;
                if (!String.IsNullOrEmpty(ftpUserName))
                {
                    serverUserName = Encryption.DecryptString(ftpUserName);
                }
                if (!String.IsNullOrEmpty(ftpUserPassword))
                {
                    serverPassword = Encryption.DecryptString(ftpUserPassword);
                }
            }
            if (ftpPort > 0)
            {
                serverPort = ftpPort;
            }
            
            // REST upload takes precedence and returns without using the FTP settings.
            if (formUserObject.RestUploadEnabled)
            {
                RESTFileUpload(fileToSend, formUserObject.RestServiceUrl);
                return;
            }

            FTPHelper.FTPFile(fileToSend, serverAddress, serverUserName, serverPassword, serverPort);
        }

        #region REST

        /// <summary>
        /// Starts an asynchronous POST of the file and returns before the upload ends; the outcome
        /// arrives later through UploadFileCompleteCallback. Only failures thrown while starting,
        /// such as a malformed URL rejected by the Uri constructor, reach this catch.
        /// </summary>
        private static void RESTFileUpload(string fileToSend, string restServiceUrl)
        {
            try
            {
                using (WebClient webClient = new WebClient())
                {
                    webClient.UploadFileCompleted += UploadFileCompleteCallback;
                    webClient.UploadFileAsync(new Uri(restServiceUrl), "POST", fileToSend);
                }
            }
            catch (Exception ex)
            {
                AddToDiagnosticsLog("RESTFileUpload failed ERROR:" + ex.Message);
                MessageBox.Show("A critical error occurred while attempting to send this file to the server. Please contact support before proceeding:" + ex.Message);
            }
        }

        /// <summary>
        /// A transport error is logged and then rethrown into the local catch, which logs it a
        /// second time and shows the message box. A successful upload only adds one log line.
        /// </summary>
        private static void UploadFileCompleteCallback(object sender, UploadFileCompletedEventArgs e)
        {
            try
            {
                if (e.Error != null)
                {
                    AddToDiagnosticsLog("REST File Upload ERROR:" + e.Error.Message);
                    throw new Exception(e.Error.Message, e.Error.InnerException);
                }

                AddToDiagnosticsLog("REST File Upload Completed successfully");
            }
            catch (Exception ex)
            {
                AddToDiagnosticsLog("REST UploadFileCompleteCallback failed ERROR:" + ex.Message);
                MessageBox.Show("A critical error occurred while attempting to send this file to the server. Please contact support before proceeding:" + ex.Message);
            }
        }

        #endregion

        #endregion

        #region Static Members

       
        #endregion

        #region Methods

        #endregion

        #region Private Methods

        /// <summary>
        /// Quotes a field only when it contains a comma, quote, CR or LF, and doubles any embedded
        /// quotes. For example, a,"b becomes "a,""b". Other values pass through unchanged.
        /// </summary>
        private static string CsvValue(string value)
        {
            if (value.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0)
            {
                return "\"" + value.Replace("\"", "\"\"") + "\"";
            }
            return value;
        }

        /// <summary>
        /// A 30-character name becomes its first 27 characters plus three dots, still 30 characters
        /// long. Text of 27 characters or fewer comes back unchanged.
        /// </summary>
        private static string SetLength(string workingText)
        {
            var result = workingText;

            // 27 worked for this display, so using same logic as display names for now.
            if (result.Length > 27)
            {
                return result.Substring(0, 27) + "...";
            }

            return result;
        }
      

        #endregion

        #region Members

        /// <summary>
        /// Used as the caption for the ExportCalls message box.
        /// </summary>
        public static string APPLICATION_NAME = "Trace Voice On Demand";

        /// <summary>
        /// Shared UI colours given as RGB values.
        /// </summary>
        public static Color TraceBlue = Color.FromArgb(94, 147, 201);
        public static Color TraceBlueBright3 = Color.FromArgb(214, 228, 241);

        public static Color TraceYellow = Color.FromArgb(218, 171, 21);
        public static Color TraceYellow2 = Color.FromArgb(237, 214, 138);
        public static Color TraceYellow3 = Color.FromArgb(246, 234, 196);
        public static Color TraceYellow4 = Color.FromArgb(251, 244, 225);
        public static Color TraceYellow5 = Color.FromArgb(254, 252, 247);

        public static Color TraceGray3 = Color.FromArgb(192, 192, 192);
        public static Color TraceGray4 = Color.FromArgb(238, 238, 238);

        /// <summary>
        /// Proxy server, user name and password cached for GetWebServiceInstance; its Custom branch
        /// reloads each one only while it is empty.
        /// </summary>
        private static string password;

        private static string proxyServer;

        /// <summary>
        /// Cached web service client returned by GetWebServiceInstance.
        /// </summary>
        private static localhost.TraceService serviceInstance;

        private static string userName;

        #endregion
    }
}
