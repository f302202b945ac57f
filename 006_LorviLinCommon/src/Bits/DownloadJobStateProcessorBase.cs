/*
 * Moves each download job one step toward an end state, based on its current BITS state.
 * Transferred jobs are completed and handed to the subclass's AfterComplete hook. Failed or stale
 * jobs are cancelled, suspended jobs with a file are resumed, and cancelled or acknowledged jobs
 * are left alone. Subclasses supply only the post-completion action.
 */
using System;
using System.Collections.Generic;
using System.IO;
using SharpBits.Base;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Bits
{
    public abstract class DownloadJobStateProcessorBase
    {
        protected abstract void AfterComplete(BitsJobAdapter job);

        public void ProcessJobs(List<BitsJobAdapter> jobs)
        {
            foreach (var job in jobs)
            {
                ProcessJob(job);
            }
        }

        public void ProcessJob(BitsJobAdapter job)
        {
            job.Log("processing job");

            switch (job.State)
            {
                case JobState.Transferred: //Ready to be completed
                    // AfterComplete runs only when Complete succeeded; on failure, Complete has
                    // already cancelled the job.
                    if (job.Complete())
                    {
                        AfterComplete(job);
                    }

                    break;
                case JobState.Error:
                    job.Cancel("job in Error state");
                    break;
                case JobState.Suspended:
                    try
                    {
                        // Both the deliberate throw for an empty file name and any Resume failure
                        // land in the catch, so every suspended job is either resumed or
                        // cancelled.
                        if (string.IsNullOrEmpty(job.LocalFileName))
                        {
                            throw new Exception();
                        }

                        job.Resume();
                    }
                    catch (Exception)
                    {
                        job.Cancel("job is suspended and has no file, canceled");
                    }

                    break;
                case JobState.Queued:
                case JobState.Connecting:
                case JobState.Transferring:
                case JobState.TransientError:
                    // Exceptions from this check are not caught here, so they propagate out of
                    // ProcessJobs and the later jobs in the list are not processed.
                    if (RemoteFileWasMovedOrDeleted(job))
                    {
                        job.Cancel("Remote file was moved or deleted, canceled");
                        return;
                    }

                    break;
                case JobState.Cancelled:
                case JobState.Acknowledged:
                    Logging.Log.Info($"Processing {job.State} job, ignoring it");
                    return;
                default:
                    job.Cancel($"job is in an unexpected state '{job.State}', canceling it");
                    break;
            }
        }

        /// <summary>
        /// Returns true for remote names starting with "http", or when the parent folder exists but
        /// the file does not. If the folder itself is not found, for example because a share is
        /// unreachable, the job is kept. Example: \\srv\share\a.zip with the share present and
        /// a.zip gone gives true.
        /// </summary>
        private static bool RemoteFileWasMovedOrDeleted(BitsJobAdapter job)
        {
            string remoteFileName = job.RemoteFileName;

            if (remoteFileName.StartsWith("http"))
            {
                return true;
            }

            bool localFolderExists = Directory.Exists(Path.GetDirectoryName(remoteFileName));
            if (localFolderExists)
            {
                return !File.Exists(remoteFileName);
            }

            return false;
        }
    }
}
