/*
 * Logs by appending each message to the given collection, ignoring the entry type; MainViewModel
 * passes its observable log list.
 */
using System.Collections.Generic;
using System.Diagnostics;
using DalmeLor;

namespace Support.UI.ViewModels
{
    public class UILogger : ILogger
    {
        readonly ICollection<string> _logs;

        public UILogger(ICollection<string> logs)
        {
            _logs = logs;
        }
        public void Log(string message, EventLogEntryType type = EventLogEntryType.Information)
        {
            _logs.Add(message);
        }
    }
}
