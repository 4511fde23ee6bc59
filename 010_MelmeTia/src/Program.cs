/*
 * Starts the desktop application as one instance per machine, using a named mutex built from the
 * assembly GUID. A second launch doesn't open a window; it writes the MRN from its command line
 * into a load file in the application directory and exits. The first instance installs exception
 * logging, moves two settings from an older settings file into the new one if needed, applies any
 * protocol MRN to the main form, and runs the form's message loop. The mutex is released once that
 * loop ends.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Xml;
using System.Collections.Specialized;
using System.Web;
using System.Diagnostics;

using LandaRen.Core.Exceptions;
using LandaRen.Core.Utilities;
using LandaRen.TraceVoice.Lib;

namespace MelmeTia
{
    /// <summary>
    /// Main Entry Class for Application
    /// </summary>
    static class Program
    {
        #region Public Fields

        public const string TVODUrlProtocol = "tvod";

        #endregion Public Fields

        #region Private Methods

        [STAThread]
        static void Main()
        {
            //Allow single instance of program (Trace Voice On Demand)
            var attributes = (GuidAttribute[])Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(GuidAttribute), false);
            // This expects a Guid attribute on the assembly; without one, indexing the empty array
            // throws before any exception handler is installed.
            string idGuid = attributes[0].Value.ToString();

            // Doubled braces give literal braces, so a GUID g becomes "Global\{g}"; the Global
            // prefix makes the name visible across all sessions, not only the current one.
            string mutexId = string.Format("Global\\{{{0}}}", idGuid);
            using (Mutex mutex = new Mutex(false, mutexId)) 
            {
                try
                {
                    // A zero timeout makes this a test that returns at once; false means another
                    // process already owns the mutex.
                    if (!mutex.WaitOne(0, false))
                    {
                        try
                        {
                            // See if we are here with the command line arguments set by the Protocol
                            SearchArguments searchArguments = CheckForProtocolMessage();

                            // Hand the patient over to the running instance through the load file
                            string patientLoadFilePath = Path.Combine(Utility.AppDirectory.FullName, "patientloadfile.txt");
                            // Deleting first means the file holds only this launch's MRN instead
                            // of appending to values left by earlier launches.
                            FileUtility.DeleteIfExists(patientLoadFilePath);
                            FileUtility.AppendTextToFile(searchArguments.MRN, patientLoadFilePath);
                        }
                        catch (Exception exception)
                        {
                            MessageBox.Show("ERROR in MAIN: " + exception.Message);
                        }

                        // Exits with code 0 even if the hand-over failed, after its error was
                        // shown.
                        System.Environment.Exit(0);
                        return;
                    }
                    // Add the event handlers for handling UI thread exceptions to the event.
                    Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);

                    // Set the unhandled exception mode to force all Windows Forms errors to go through our handler.
                    Application.SetUnhandledExceptionMode(UnhandledExceptionMode.Automatic);

                    // Add the event handler for handling non-UI thread exceptions to the event. 
                    AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);

                    Application.EnableVisualStyles();
                    Application.SetCompatibleTextRenderingDefault(false);
                    // The form is built before the settings move and argument parsing so that
                    // MRNSet can be assigned before it is shown.
                    TraceVoiceMain form = new TraceVoiceMain();

                    try
                    {
                        // Settings of older installs may still be in the install directory under Program Files
                        string oldProductInstallPath = Path.Combine (Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "TraceVoice");
                        oldProductInstallPath = Path.Combine(oldProductInstallPath, "ApplicationSettings.xml");

                        string appSettingsPath = Path.Combine(SettingsManager.AppDirectory.FullName, "ApplicationSettings.xml");

                         // If the old install location setting xml exists, and the new location doesnt' exist, migrate them to the new location
                        if ((File.Exists(oldProductInstallPath)) && (!File.Exists(appSettingsPath)))
                        {
                            // Create the new ApplicationSettings.xml
                            FileUtility.AppendTextToFile("<settings></settings>", appSettingsPath);

                            // Migrate wave file directory over
                            string waveFileDirectory = GetSetting(UserSettingsEnum.WaveFileDirectory.ToString(), string.Empty, oldProductInstallPath);
                            if (!string.IsNullOrEmpty (waveFileDirectory))
                            {
                                SettingsManager settingsManager = new SettingsManager(SettingsManager.AppSettingsPath);
                                settingsManager.SaveSetting(UserSettingsEnum.WaveFileDirectory.ToString(), waveFileDirectory);
                            }

                            // Migrate etfPath over
                            string etfPath = GetSetting(ApplicationSettingsEnum.EtfPath.ToString(), string.Empty, oldProductInstallPath);
                            if (!string.IsNullOrEmpty (etfPath))
                            {
                                SettingsManager settingsManager = new SettingsManager(SettingsManager.AppSettingsPath);
                                settingsManager.SaveSetting(ApplicationSettingsEnum.EtfPath.ToString(), etfPath);
                            }
                        }

                        // Go get the protocol search arguments
                        SearchArguments Args = CheckForProtocolMessage();
                        // Only a non-empty MRN is passed on, so a plain launch leaves the form's
                        // MRN untouched.
                        if (!string.IsNullOrEmpty(Args.MRN))
                        {
                            form.MRNSet = Args.MRN;
                        }
                        
                    }
                    catch (Exception exception)
                    {
                        // Any failure while moving settings or parsing arguments is shown, but the
                        // form still runs below.
                        MessageBox.Show(exception.Message);
                    }
                    
                    // Blocks until the main form closes; only then does the finally block run.
                    Application.Run(form);
                }
                finally
                {
                    // Releases the ownership taken by WaitOne so another launch can become the
                    // main instance.
                    mutex.ReleaseMutex();
                }
            }
           
        }

        /// <summary>
        /// Reads the MRN from the first command-line argument (index 0 is the program path) and
        /// returns a SearchArguments with only MRN possibly set; with no argument it returns one
        /// whose fields are all null.
        /// </summary>
        private static SearchArguments CheckForProtocolMessage()
        {
            SearchArguments args = new SearchArguments();

            string[] cmdArgs = System.Environment.GetCommandLineArgs();

            if (cmdArgs.Length <= 1)
            {
                return args;
            }

            string argument = cmdArgs[1];

            if (argument.EndsWith("/"))
            {
                argument = argument.Substring(0, argument.Length - 1);
            }

            try
            {
                // Throws for text that isn't an absolute URI, which sends control to the fallback
                // below; a valid URI without an mrn key leaves MRN null and skips the fallback.
                var uri = new Uri(argument);

                NameValueCollection queries = HttpUtility.ParseQueryString(uri.Query);

                if (queries["mrn"] != null)
                {
                    args.MRN = queries["mrn"];
                }

            }
            catch
            {
                // Try a different query format
                try
                {
                    // Fallback for input like "mrn=123": split on '=', and if the part before the
                    // first '=' ends with "mrn" in any case, the trimmed second part becomes the
                    // MRN; in "mrn=1=2" only "1" is kept.
                    var mrnArray = argument.Split(new char[] { '=' });

                    if ((mrnArray.Length > 1) && (mrnArray[0].Trim().ToLower().EndsWith("mrn")))
                    {
                        args.MRN = mrnArray[1].Trim();
                    }
                }
                catch { }
            }

            return args;
        }

        /// <summary>
        /// Needed for an upgrade scenario
        /// </summary>
        /// <param name="settingName"></param>
        /// <param name="defaultValue"></param>
        /// <param name="settingsPath"></param>
        /// <returns></returns>
        private static string GetSetting(string settingName, string defaultValue, string settingsPath)
        {
            // Loads the whole file on each call; Load throws if the file is missing or isn't
            // well-formed XML, which Main's surrounding catch reports.
            XmlDocument xDoc = new XmlDocument();
            // A null resolver keeps the parser from fetching external resources such as DTDs
            // referenced by the file.
            xDoc.XmlResolver = null;
            xDoc.Load(settingsPath);

            // Looks for an element named after the setting directly under the settings root; for
            // the name "EtfPath" the path is "settings/EtfPath", and the first match wins.
            XmlNode node = xDoc.SelectSingleNode("settings/" + settingName);

            if (node != null)
            {
                // InnerText joins the text of all descendants, so a nested element returns its
                // combined text.
                return node.InnerText;
            }
            else
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Receives exceptions from the UI thread that Automatic mode routes here; it only writes
        /// them to the diagnostics log and shows nothing.
        /// </summary>
        private static void Application_ThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            Utility.AddToDiagnosticsLog(Utility.APPLICATION_NAME + " Error:" + ExceptionHelper.ExceptionAsText(e.Exception));
        }

        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            try
            {
                // ExceptionObject is cast to Exception, so a thrown object of another type makes
                // the cast fail and ends up in the catch below.
                Utility.AddToDiagnosticsLog(Utility.APPLICATION_NAME + " Error:" + ExceptionHelper.ExceptionAsText((Exception)e.ExceptionObject));
            }
            catch (Exception loggingException)
            {
                // Shown only when logging itself fails, telling the user the error couldn't be
                // recorded.
                MessageBox.Show("An error was detected and Trace Voice On Demand is not able to continue. The error is not able to be logged: " + loggingException.Message, "Trace Voice", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion Private Methods
    }
}
