// Stand-in for Microsoft.Practices.EnterpriseLibrary.Logging.LogEntry (Enterprise Library Logging, not served
// by any registry): the fields the callers set on one log message.
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Microsoft.Practices.EnterpriseLibrary.Logging
{
    public class LogEntry
    {
        public LogEntry()
        {
            Categories = new List<string>();
            Title = string.Empty;
            Message = string.Empty;
            Severity = TraceEventType.Information;
            Priority = -1;
            TimeStamp = DateTime.UtcNow;
            ProcessName = Process.GetCurrentProcess().ProcessName;
        }

        public string Title { get; set; }
        public string Message { get; set; }
        public ICollection<string> Categories { get; set; }
        public TraceEventType Severity { get; set; }
        public int Priority { get; set; }
        public int EventId { get; set; }
        public string ProcessName { get; set; }
        public DateTime TimeStamp { get; set; }

        public override string ToString()
        {
            return string.Format("{0:u} {1} [{2}] priority {3} event {4} {5} ({6}): {7}",
                TimeStamp, Severity, string.Join(",", Categories), Priority, EventId, Title, ProcessName, Message);
        }
    }
}
