using System;
using System.Collections.Generic;
using System.IO;
using System.Security;
using System.Diagnostics;
using System.Configuration;
using LandaRen.Core.Utilities;

namespace LandaRen.TraceVoice.Lib
{
  //A simple Logging Class
  public class Logging
  {
    public static string DiagnosticLogFilePath;
    public static bool DiagnosticsEnabled = Change.ToBool(ConfigurationManager.AppSettings["DiagnosticsEnabled"]);

    //Maximum diagnostic file size
    public static long maxLogSize = 800000;

    public Logging(string diagnosticLogPath)
    {
      DiagnosticLogFilePath = diagnosticLogPath;
    }

    /// <summary>
    /// Writes a given <paramref name="diagnosticString"/> to the log
    /// </summary>
    /// <param name="diagnosticString"></param>
    public static void AddToDiagnosticLog(string diagnosticString)
    {
      try
      {
        if (DiagnosticsEnabled)
          WriteToLog(maxLogSize, DiagnosticLogFilePath, diagnosticString);
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Writes a string message to a log file
    /// </summary>
    /// <param name="maxSizeLogFile">Maximum size of the log file in bytes, on reaching the value the current log file is copied to a backup file and a new log file is created</param>
    /// <param name="logPath">Path of the <paramref name="logMessage"/></param>
    /// <param name="logMessage">The message string to be written to a log</param>
    public static void WriteToLog(long maxSizeLogFile, string logPath, string logMessage)
    {
      try
      {
        FileInfo logFile = new FileInfo(logPath);
        if (logFile.Exists && logFile.Length > maxSizeLogFile)
        {
          logFile.CopyTo(Path.Combine(logFile.DirectoryName + string.Empty, logFile.Name) + "bak", true);
          logFile.Delete();
        }
        using (StreamWriter sw = File.AppendText(logPath))
        {
          if (sw.BaseStream.CanWrite && sw.BaseStream.CanSeek)
          {
            sw.BaseStream.Seek(0, SeekOrigin.End);
            //Wrtie timestamp of log entry
            sw.WriteLine(DateTime.Now.ToString() + "\t" + logMessage);
          }
          sw.Close();
        }
      }
      catch (Exception)
      {
        //Will not rethrow error.
      }
    }

    public void WriteToLog(string logMessage)
    {
      try
      {
        FileInfo logFile = new FileInfo(DiagnosticLogFilePath);
        if (logFile.Exists && logFile.Length > maxLogSize)
        {
          logFile.CopyTo(Path.Combine(logFile.DirectoryName + string.Empty, logFile.Name) + "bak", true);
          logFile.Delete();
        }
        using (StreamWriter sw = File.AppendText(DiagnosticLogFilePath))
        {
          if (sw.BaseStream.CanWrite && sw.BaseStream.CanSeek)
          {
            sw.BaseStream.Seek(0, SeekOrigin.End);
            //Wrtie timestamp of log entry
            sw.WriteLine(DateTime.Now.ToString() + "\t" + logMessage);
          }
          sw.Close();
        }
      }
      catch (Exception)
      {
        //Will not rethrow error.

      }
    }

    /// <summary>
    /// Writes an entry to the event log for the given source, creating the source if needed.
    /// </summary>
    /// <param name="Source"></param>
    /// <param name="Message"></param>
    /// <param name="EntryType"></param>
    public void WriteToEventLog(string Source, string Message, EventLogEntryType EntryType)
    {
      try
      {
        if (!EventLog.SourceExists(Source))
        {
          EventLog.CreateEventSource(Source, "Trace Voice");
        }
        EventLog.WriteEntry(Source, Message, EntryType);

      }
      catch (Exception)
      {
      }
    }
  }
}
