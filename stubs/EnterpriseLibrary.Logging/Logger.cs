// Stand-in for Microsoft.Practices.EnterpriseLibrary.Logging.Logger (Enterprise Library Logging, not served by
// any registry). Writes each entry as one line to a log file: the appSettings key
// "EnterpriseLibrary.Logging.File" names it, else logging.log in the temp folder.
using System;
using System.Configuration;
using System.IO;

namespace Microsoft.Practices.EnterpriseLibrary.Logging
{
    public static class Logger
    {
        private static readonly object writeLock = new object();

        public static string LogFilePath
        {
            get
            {
                string path = ConfigurationManager.AppSettings["EnterpriseLibrary.Logging.File"];
                return string.IsNullOrEmpty(path) ? Path.Combine(Path.GetTempPath(), "logging.log") : path;
            }
        }

        public static void Write(LogEntry log)
        {
            lock (writeLock)
            {
                File.AppendAllText(LogFilePath, log + Environment.NewLine);
            }
        }
    }
}
