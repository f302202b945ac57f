/*
 * Lists, creates and processes BITS jobs, telling them apart from other jobs on the machine by the
 * display name passed to the constructor. Job enumeration runs on a worker task with a
 * three-second timeout and up to two retries. The resulting jobs are wrapped in BitsJobAdapter and
 * passed to the state processor. The SharpBits manager is created and owned by this object and
 * released in Dispose.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using SharpBits.Base;
using LorviLin.Common.Extensions;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Bits
{
    //Every time we need a new manager we need to instantiate a new one, because the state has changed (EnumJobs())
    public class LorvilinBitsManager : IDisposable
    {
        private const int NoProgressTimeout = 5 * 24 * 60 * 60; // 5 days
        private readonly BitsManager _jobManager;
        private readonly DownloadJobStateProcessorBase _jobStateProcessor;
        private readonly string _lorvilinJobsName;

        public LorvilinBitsManager(DownloadJobStateProcessorBase jobStateProcessor, string lorvilinJobsName)
        {
            _jobManager = new BitsManager();
            _jobStateProcessor = jobStateProcessor;
            _lorvilinJobsName = lorvilinJobsName;
        }

        public void ProcessJob(BitsJobAdapter job)
        {
            _jobStateProcessor.ProcessJob(job);
        }

        public void ProcessJobs()
        {
            _jobStateProcessor.ProcessJobs(Jobs());
        }

        /// <summary>
        /// The handler is attached to this instance's BitsManager only, not to any manager created
        /// later for a fresh job list.
        /// </summary>
        public void AddDownloadFinishedHandlers(EventHandler<NotificationEventArgs> jobTransferred)
        {
            _jobManager.OnJobTransferred += jobTransferred;
        }

        public List<BitsJobAdapter> Jobs()
        {
            return SelectLorviLinJobs(RefreshAndGetAllJobsWithRetryAndTimeout());
        }

        public List<BitsJobAdapter> SelectLorviLinJobs(IEnumerable<BitsJob> bitsJobs)
        {
            // Keeps only exact, case-sensitive display-name matches, which is why CreateJob gives
            // every job the same name.
            return bitsJobs.Where(job => job.DisplayName == _lorvilinJobsName).Select(job => new BitsJobAdapter(job)).ToList();
        }

        /// <summary>
        /// Makes up to three attempts (the first plus two retries), each waiting at most three
        /// seconds, so a hanging enumeration fails after about nine seconds. A timed-out task is
        /// not cancelled and keeps running in the background. A faulted task makes Wait throw, and
        /// that case is retried as well.
        /// </summary>
        private BitsJob[] RefreshAndGetAllJobsWithRetryAndTimeout(int numberOfRetries = 2)
        {
            try
            {
                var task = Task.Run(RefreshAndGetAllJobs);

                if (!task.Wait(TimeSpan.FromSeconds(3)))
                {
                    throw new Exception("RefreshAndGetAllJobs Timed out");
                }

                BitsJob[] tasks = task.Result;

                if (tasks == null)
                {
                    throw new Exception("RefreshAndGetAllJobs failed");
                }

                return tasks;
            }
            catch (Exception e)
            {
                if (numberOfRetries > 0)
                {
                    return RefreshAndGetAllJobsWithRetryAndTimeout(numberOfRetries - 1);
                }

                //rethrowing keeps the stacktrace
                throw e.Capture();
            }
        }

        private BitsJob[] RefreshAndGetAllJobs()
        {
            try
            {
                return _jobManager.EnumJobs().Values.ToArray();
            }
            catch (Exception e)
            {
                Logging.Log.Fatal("Bits JobManager.EnumJobs failed");
                //rethrowing keeps the stacktrace
                throw e.Capture();
            }
        }

        public BitsJobAdapter CreateJob(JobType jobType)
        {
            var job = _jobManager.CreateJob(_lorvilinJobsName, jobType);
            // The constant works out to 432,000 seconds.
            job.NoProgressTimeout = NoProgressTimeout;
            job.Priority = JobPriority.Low;

            return new BitsJobAdapter(job);
        }

        /// <summary>
        /// Swallows failures from listing the jobs as well as each per-job cancel failure, so this
        /// method never throws.
        /// </summary>
        public void TryCancelAll(string reason)
        {
            try
            {
                foreach (var job in Jobs())
                {
                    job.TryCancel(reason);
                }
            }
            catch
            {
            }
        }

        public void Dispose()
        {
            _jobManager?.Dispose();
        }
    }
}
