/*
 * Logger that drops every message, for callers that need an ILogger but want no output.
 */
using System.Diagnostics;
using DalmeLor;

namespace Support.ConsoleApp
{
	internal class NullLogger : ILogger
	{
		public void Log(string message, EventLogEntryType type = EventLogEntryType.Information)
		{
		}
	}
}
