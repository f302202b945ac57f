/*
 * Base for every diagnostic check. Callers run Check, which logs a start and an end around the
 * subclass's PerformCheck and turns any exception into an Error result with a generic description.
 */
using System;
using Support.UI.ViewModels;
using DalmeLor;

namespace Support.Checks
{
	public abstract class CheckBase
	{
		private readonly ILogger _logger;
		protected const string AnErrorOccurred = "An error occurred, please check the logs for more information.";

		public abstract string Name { get; }
		public abstract string Tooltip { get; }
		/// <summary>
		/// Subclasses write this during PerformCheck and callers read it through Description. It
		/// stays null until something assigns it.
		/// </summary>
		protected string _description;
		public string Description { get { return _description; } }

		protected CheckBase(ILogger logger)
		{
			_logger = logger;
		}

		public CheckResult Check()
		{
			Log("Starting Check for " + Name + "...");
			try
			{
				return PerformCheck();
			}
			catch (Exception e)
			{
				_description = AnErrorOccurred;
				Log($"An error occurred: {e}.");
				return CheckResult.Error;
			}
			finally
			{
				Log("Ending Check for " + Name + ".");
				// The empty line separates consecutive checks in the log.
				Log("");
			}
		}

		protected abstract CheckResult PerformCheck();

		protected void Log(string message)
		{
			_logger?.Log(message);
		}
	}
}
