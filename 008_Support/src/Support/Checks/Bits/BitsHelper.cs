/*
 * Helpers that list BITS jobs and test whether the current process may create one. Both methods
 * work on a BitsManager the caller supplies.
 */
using System;
using System.Linq;
using SharpBits.Base;
using LorviLin.Common.Processes;

namespace Support.Checks.Bits
{
	internal class BitsHelper
	{
		public static BitsJob[] GetSessionJobs(BitsManager manager)
		{
			// Compares owner and session user names case-insensitively by lowering both. An admin
			// process filters every user's jobs from GetJobs; any other process filters only its
			// own.
			return GetJobs(manager).Where(job => job.OwnerName.ToLower() == Context.SessionUserName.ToLower()).ToArray();
		}

		public static bool ProcessUserCanAddNewJob(BitsManager manager)
		{
			try
			{
				// Creating a download job and cancelling it at once tests the permission without
				// leaving a job behind. An exception from either call gives false.
				manager.CreateJob("azerty", JobType.Download).Cancel();
				return true;
			}
			catch
			{
				return false;
			}
		}

		private static BitsJob[] GetJobs(BitsManager manager)
		{
			if (CurrentProcess.ProcessIsRunningAsAdmin())
			{
				return manager.EnumJobs(JobOwner.AllUsers).Values.ToArray();
			}
			return manager.EnumJobs().Values.ToArray();
		}
	}
}
