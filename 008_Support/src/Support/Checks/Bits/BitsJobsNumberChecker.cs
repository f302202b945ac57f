/*
 * Checks whether the current user can still create BITS jobs, and as its fix cancels the session
 * user's jobs that are in an error state. PerformCheck and PerformFix override FixableCheckBase
 * and report through the inherited _description field and Log. When the process runs as
 * administrator, the check counts the session user's jobs against MaxJobsPerUser; otherwise it
 * asks BitsHelper whether the process user can add a job. After canceling, the fix runs the check
 * again without logging. If the issue remains, it appends advice based on which user runs the
 * process and whether it is elevated.
 */
using System;
using System.Linq;
using System.Windows;
using Support.UI.ViewModels;
using LorviLin.Common;
using Processes = LorviLin.Common.Processes;
using SharpBits.Base;

namespace Support.Checks.Bits
{
    public class BitsJobsNumberChecker : FixableCheckBase
    {
        /// <summary>
        /// Used only on the administrator path: 49 jobs gives NoIssue, 50 or more gives HasIssue.
        /// </summary>
        private const int MaxJobsPerUser = 50;
        private const string CannotCreateBitsJob = "cannot create a new BITS job. Maximum job amount must have been reached.";

        public override string Name
        {
            get { return "BITS Jobs"; }
        }

        public override string Tooltip
        {
            get { return "Checks that BITS is not stuck by too many faulty jobs."; }
        }

        public BitsJobsNumberChecker(UILogger logger = null) : base(logger)
        {
        }

        protected override CheckResult PerformCheck()
        {
            CheckResult checkResult = CheckBitsJobs();
            switch (checkResult)
            {
                case CheckResult.HasIssue:
                    // The wording follows the check's two paths: only the admin path counted jobs
                    // for the session user, and the other path reports the failed add test for the
                    // process user.
                    _description = Processes.CurrentProcess.ProcessIsRunningAsAdmin()
                        ? string.Format("There is more than {0} BITS job(s) for user: {1}.", MaxJobsPerUser, Context.SessionUserName)
                        : string.Format("User {0} {1}", Context.ProcessUserName, CannotCreateBitsJob);
                    _description += "\n";
                    _description += "If LorviLin cannot create BITS jobs, customization sharing and auto-update will not work properly.";
                    break;
                case CheckResult.Error:
                    _description = AnErrorOccurred;
                    break;
                case CheckResult.NoIssue:
                    _description = "BITS jobs can be created.";
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            
            return checkResult;
        }

        /// <summary>
        /// PerformFix passes false so its re-check does not repeat the session logging.
        /// </summary>
        private CheckResult CheckBitsJobs(bool logVerbose = true)
        {
            // The manager is disposed on every return path, including both early returns.
            using (var manager = new BitsManager())
            {
                BitsJob[] sessionJobs = BitsHelper.GetSessionJobs(manager);

                var sessionJobsAmount = sessionJobs.Length;

                if (logVerbose)
                {
                    Log("Current session user: " + Context.SessionUserName);
                    Log(string.Format("Enumerate BITS Jobs: {0} job(s) found for the current session user.", sessionJobs.Length));  
                }

                // If user is running this as admin CanAddJob will always report true.
                // As we want to detect as many jobs are possible, we count here...
                if (Processes.CurrentProcess.ProcessIsRunningAsAdmin())
                {
                    return sessionJobsAmount >= MaxJobsPerUser ? CheckResult.HasIssue : CheckResult.NoIssue;
                }

                // Outside the admin case, the result comes from BitsHelper's add-job test, not
                // from the count logged above.
                if (BitsHelper.ProcessUserCanAddNewJob(manager))
                {
                    if (logVerbose)
                    {
                        Log("User can create a new BITS job.");
                    }

                    return CheckResult.NoIssue;
                }

                if (logVerbose)
                {
                    Log("User cannot create a new BITS job. Maximum job amount must have been reached.");
                }

                return CheckResult.HasIssue;
            }
        }

        protected override bool PerformFix()
        {
            CancelFaultyJobsAndFillDescription();
            // The description filled in by the cancellation step is kept, and on failure advice is
            // appended to it.
            var issueFixed = CheckBitsJobs(false) == CheckResult.NoIssue;
            if (!issueFixed)
            {
                GiveMoreDetailAboutFixFailure();
            }

            return issueFixed;
        }

        private void CancelFaultyJobsAndFillDescription()
        {
            using (var manager = new BitsManager())
            {
                Log("Canceling all faulty jobs for user: " + Context.SessionUserName + ".");
                BitsJob[] sessionJobs = BitsHelper.GetSessionJobs(manager);
                // Only jobs in Error or TransientError are canceled, and jobs in any other state
                // remain; ToArray evaluates the filter once, before the first Cancel.
                foreach (BitsJob job in sessionJobs.Where(j => j.State == JobState.TransientError || j.State == JobState.Error).ToArray())
                {
                    job.Cancel();
                }

                // The count is taken again after canceling: 52 jobs before and 40 after reports 12
                // canceled and 40 remaining.
                int amountOfSessionJobsAfterCancelation = BitsHelper.GetSessionJobs(manager).Length;
                string fixMessage = string.Format("{0} job(s) canceled. {1} remaining for user: {2}.",
                                                        sessionJobs.Length - amountOfSessionJobsAfterCancelation,
                                                        amountOfSessionJobsAfterCancelation,
                                                        Context.SessionUserName);
                Log(fixMessage);
                _description = fixMessage;
            }
        }

        private void GiveMoreDetailAboutFixFailure()
        {
            _description += "\n";
            // A mismatch between the process user and the session user is reported first;
            // elevation advice is given only when they are the same user.
            if (Context.ProcessUserName != Context.SessionUserName)
            {
                _description += "Please run this application as the logged in user in order for this fix to work correctly.";
            }
            else
            {
                // Each hint switches the check to its other path: elevation turns on job counting,
                // and a regular user gets the add-job test.
                _description += !Processes.CurrentProcess.ProcessIsRunningAsAdmin()
                                    ? "Please try to run this application as administrator to potentially detect more jobs."
                                    : "Please try to run this application as a regular user.";
            }
        }
    }
}
