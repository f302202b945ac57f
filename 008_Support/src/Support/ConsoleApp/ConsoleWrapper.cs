/*
 * Console front end that the app uses both as a writer and as an ILogger. Log messages become
 * plain lines, and the entry type is ignored.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using DalmeLor;

namespace Support.ConsoleApp
{
	internal class ConsoleWrapper : ILogger
	{
		[DllImport("kernel32.dll")]
		[return: MarshalAs(UnmanagedType.Bool)]
		private static extern bool AllocConsole();

		public TextWriter Error
		{
			get
			{
				return Console.Error;
			}
		}

		public ConsoleWrapper(bool hideConsole)
		{
			// Make the console appear in the foreground
			if (!hideConsole)
			{
				// The return value is ignored, so if a console already exists the process simply
				// carries on.
				AllocConsole();
			}
		}

		void ILogger.Log(string message, EventLogEntryType type)
		{
			WriteLine(message);
		}

		public void WriteLine(string message = null)
		{
			Console.WriteLine(message);
		}

		public ConsoleKeyInfo ReadKey()
		{
			return Console.ReadKey();
		}
	}
}
