// Stand-in for SharpBits.Base (not served): the job manager. Jobs live as long as this process and are
// shared by every manager, as BITS shares them between the programs of a session.
using System;
using System.Collections.Generic;
using System.Linq;

namespace SharpBits.Base
{
    public class BitsManager : IDisposable
    {
        private static readonly List<BitsJob> AllJobs = new List<BitsJob>();

        public event EventHandler<NotificationEventArgs> OnJobTransferred;

        public BitsManager()
        {
            BitsJob.Transferred += RaiseJobTransferred;
        }

        /// <summary>
        /// The jobs not yet acknowledged nor cancelled, by id. Every job here belongs to the current user.
        /// </summary>
        public Dictionary<Guid, BitsJob> EnumJobs(JobOwner owner = JobOwner.CurrentUser)
        {
            lock (AllJobs)
            {
                AllJobs.RemoveAll(job => job.State == JobState.Acknowledged || job.State == JobState.Cancelled);
                return AllJobs.ToDictionary(job => job.JobId);
            }
        }

        /// <summary>
        /// A new job, suspended until Resume is called.
        /// </summary>
        public BitsJob CreateJob(string displayName, JobType jobType)
        {
            if (jobType != JobType.Download)
            {
                throw new NotSupportedException("Only download jobs are supported by this stand-in.");
            }
            var job = new BitsJob(displayName, jobType);
            lock (AllJobs)
            {
                AllJobs.Add(job);
            }
            return job;
        }

        private void RaiseJobTransferred(object sender, NotificationEventArgs e)
        {
            OnJobTransferred?.Invoke(this, e);
        }

        public void Dispose()
        {
            BitsJob.Transferred -= RaiseJobTransferred;
        }
    }

    public class NotificationEventArgs : EventArgs
    {
        public NotificationEventArgs(BitsJob job)
        {
            Job = job;
        }

        public BitsJob Job { get; }
    }
}
