/*
 * Wraps one SharpBits BitsJob behind IDownloadJob. It exposes the job's single file names, its
 * description and its state, plus resume, cancel and complete operations. Each operation that
 * changes the job also writes a log line. Log enriches every message with a snapshot of the job,
 * read through the private pass-through properties below. Logging never throws: if building the
 * snapshot fails, the bare message is used, and if writing fails, the error is swallowed, so
 * callers can log from inside catch blocks.
 */
using System;
using System.Linq;
using SharpBits.Base;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Bits
{
    public class BitsJobAdapter : IDownloadJob
    {
        private readonly BitsJob _job;

        public BitsJobAdapter(BitsJob job)
        {
            _job = job;
        }

        /// <summary>
        /// Returns the job's only file, or null when the enumeration is null or empty.
        /// SingleOrDefault throws InvalidOperationException if the job holds more than one file, so
        /// the name properties below assume single-file jobs.
        /// </summary>
        private BitsFile FileOrNothing()
        {
            var files = _job.EnumFiles();
            return files?.SingleOrDefault();
        }

        public string RemoteFileName
        {
            get
            {
                var file = FileOrNothing();
                // A missing file yields an empty string rather than null, so the log message and
                // callers testing with string.IsNullOrEmpty can use the value directly.
                return file == null ? "" : file.RemoteName;
            }
        }

        public string LocalFileName
        {
            get
            {
                var file = FileOrNothing();
                return file == null ? "" : file.LocalName;
            }
        }

        public void Resume()
        {
            _job.Resume();
            Log("Job resumed");
        }

        /// <summary>
        /// Always throws, whatever the job's state; the Obsolete attribute also makes any call site
        /// raise a compiler warning.
        /// </summary>
        [Obsolete("Do not use")]
        public void Suspend()
        {
            throw new InvalidOperationException(
                "jobs in the suspended state take a lot of time (several dozens of seconds) to appear in the list of Jobs, don't use this state");
        }

        public void Cancel(string reason, Exception exception = null)
        {
            _job.Cancel();
            string message = $"Job canceled ({reason})";
            Log(message, exception);
        }

        /// <summary>
        /// Returns true only when the BITS Complete call succeeds. Any exception instead cancels
        /// the job, logs at error level with that exception, and returns false, so callers run
        /// post-completion work only on true.
        /// </summary>
        public bool Complete()
        {
            try
            {
                _job.Complete();
                Log("Job completed");
                return true;
            }
            catch (Exception e)
            {
                Cancel("couldn't complete the job, it's likely that the temp file was moved or deleted", e);
            }

            return false;
        }

        public void AddFile(string remoteName, string localName)
        {
            _job.AddFile(remoteName, localName);
        }

        public string Description
        {
            get { return _job.Description; }
            set { _job.Description = value; }
        }

        /// <summary>
        /// The private pass-throughs from here to JobType only feed BuildLogMessage; State is
        /// public because the state processor switches on it.
        /// </summary>
        private string DisplayName => _job.DisplayName;

        private JobProgress Progress => _job.Progress;

        private ulong ErrorCount => _job.ErrorCount;

        private BitsError Error => _job.Error;

        private Guid JobId => _job.JobId;

        public JobState State => _job.State;

        private JobTimes JobTimes => _job.JobTimes;

        private JobType JobType => _job.JobType;

        public void Log(string message, Exception exception = null)
        {
            try
            {
                string fullMessage = BuildLogMessage(message);

                if (exception == null)
                    Logging.Log.Info(fullMessage);
                else
                    Logging.Log.Error(fullMessage, exception);
            }
            catch
            {
                //ignored
            }
        }

        /// <summary>
        /// Reading these properties queries the live job and can throw, for instance RemoteFileName
        /// on a job with several files. The catch then returns the caller's message unchanged so
        /// the log line is still written.
        /// </summary>
        private string BuildLogMessage(string message)
        {
            try
            {
                return message + 
                    $": LorviLin BITS Job {JobId}, type {JobType}, creation time {JobTimes.CreationTime}, modification time {JobTimes.ModificationTime}, transfer time {JobTimes.TransferCompletionTime}, name: {DisplayName}, description: \"{Description}\", error count: {ErrorCount}, error: \"{GetErrorString()}\", progress: {Progress.BytesTransferred}/{Progress.BytesTotal}, state: {State}, file: {RemoteFileName}";
            }
            catch
            {
                return message;
            }
        }

        private string GetErrorString()
        {
            // With no error the segment is an empty string inside the quotes of the log line;
            // otherwise Error is read again for each field.
            if (Error == null)
                return "";
            try
            {
                return
                    $"error description: \"{Error.Description}\", context description: \"{Error.ContextDescription}\", error code: \"{Error.ErrorCode}\", error context: \"{Error.ErrorContext}\", file: \"{Error.File}\", protocol: \"{Error.Protocol}\", ";
            }
            catch
            {
                return "an error found but it couldn't be logged it properly...";
            }
        }

        /// <summary>
        /// Failures of Cancel are swallowed, which lets TryCancelAll keep cancelling the remaining
        /// jobs after one fails.
        /// </summary>
        public void TryCancel(string reason)
        {
            try
            {
                Cancel(reason);
            }
            catch
            {
            }
        }
    }
}
