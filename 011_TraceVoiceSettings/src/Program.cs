/*
 * Runs the settings window, sending any exception that escapes it to the Windows event log and a
 * message box, and offers a helper that appends text to a diagnostics file in the application
 * directory.
 */
using System;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib;

namespace TraceVoiceSettings
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main( )
        {
            System.Diagnostics.EventLog eventLog = new System.Diagnostics.EventLog();
            eventLog.Source = "PCCall";
            try
            {               
                // These calls must come before any window is created, so they precede Run.
                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);
                Application.Run(new TraceVoiceSettings() );
            }
            catch (Exception ex)
            {
                eventLog.WriteEntry("Trace Voice Settings Error:" + ex.Message);
                MessageBox.Show(ex.Message);
            }
        }

        public static void AddToDiagnosticsLog(string textToLog)
        {
            // The new instance is not kept; the static call below runs only after it has been
            // built with the diagnostics file path.
            new Logging(System.IO.Path.Combine(SettingsManager.AppDirectory.FullName, "diagnostics.txt"));
            Logging.AddToDiagnosticLog(textToLog);
        }
    }
}
