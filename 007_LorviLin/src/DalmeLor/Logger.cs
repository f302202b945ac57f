using System;
using System.Diagnostics;

namespace DalmeLor
{
    public class Logger : ILogger
    {
        /// <summary>
        /// Prefixes the entry with the local time and writes it under the "DalmeLor" event source.
        /// </summary>
        public void Log(string message, EventLogEntryType type = EventLogEntryType.Information)
        {
            var utcNow = DateTime.UtcNow;
            utcNow = utcNow.ToLocalTime();
            message = $"{utcNow}: {message}";
            EventLog.WriteEntry("DalmeLor", message, type);
        }
    }
}
