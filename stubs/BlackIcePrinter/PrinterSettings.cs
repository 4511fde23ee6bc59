// Stand-in for the capture printer driver's own configuration (spool and output folders), read from
// BlackIcePrinter.dll.config beside this assembly. Relative folders count from that folder.
using System;
using System.Configuration;
using System.IO;

namespace BlackIcePrinter
{
    public static class PrinterSettings
    {
        private static string BaseFolder
        {
            get { return Path.GetDirectoryName(typeof(PrinterSettings).Assembly.Location); }
        }

        private static string Read(string key, string fallback)
        {
            try
            {
                Configuration config = ConfigurationManager.OpenExeConfiguration(typeof(PrinterSettings).Assembly.Location);
                KeyValueConfigurationElement entry = config.AppSettings.Settings[key];
                if (entry != null && !string.IsNullOrEmpty(entry.Value)) return entry.Value;
            }
            catch (ConfigurationErrorsException)
            {
            }
            return fallback;
        }

        /// <summary>Folder the printer takes documents from; each file put there is one print job.</summary>
        public static string SpoolFolder
        {
            get { return Path.GetFullPath(Path.Combine(BaseFolder, Read("SpoolFolder", "printer/spool"))); }
        }

        /// <summary>Folder the printer writes each job's PDF and group file to.</summary>
        public static string OutputFolder
        {
            get { return Path.GetFullPath(Path.Combine(BaseFolder, Read("OutputFolder", "printer/out"))); }
        }

        public static int PollInterval
        {
            get
            {
                int value;
                return int.TryParse(Read("PollInterval", "500"), out value) && value > 0 ? value : 500;
            }
        }
    }
}
