/*
 * Logging contract: a message plus an event-log entry type, Information by default.
 */
using System.Diagnostics;

namespace DalmeLor
{
    public interface ILogger
    {
        void Log(string message, EventLogEntryType type = EventLogEntryType.Information);
    }
}
