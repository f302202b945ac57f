/*
 * Adds a Fix step to the check base. It logs around PerformFix and turns any exception into false
 * with the generic error description.
 */
using System;
using Support.UI.ViewModels;
using DalmeLor;

namespace Support.Checks
{
	public abstract class FixableCheckBase : CheckBase
	{
		protected FixableCheckBase(ILogger logger) : base(logger)
		{

		}

		public bool Fix()
		{
			Log("Starting fix for " + Name + "...");
			try
			{
				return PerformFix();
			}
			catch (Exception e)
			{
				_description = AnErrorOccurred;
				// Only the exception message is logged here, whereas Check logs the whole
				// exception.
				Log("An error occurred: " + e.Message + ".");
				return false;
			}
			finally
			{
				Log("Ending fix for " + Name + ".");
				Log("");
			}
		}

		protected abstract bool PerformFix();
	}
}
