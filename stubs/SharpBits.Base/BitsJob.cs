// Stand-in for SharpBits.Base (not served): a download job. Resume downloads each file over HTTP (or copies
// it from a file share) into a
// temporary file beside its local name; Complete moves it there, Cancel deletes it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;

namespace SharpBits.Base
{
    public class BitsJob
    {
        internal static event EventHandler<NotificationEventArgs> Transferred;

        private readonly List<BitsFile> _files = new List<BitsFile>();

        internal BitsJob(string displayName, JobType jobType)
        {
            JobId = Guid.NewGuid();
            DisplayName = displayName;
            JobType = jobType;
            JobTimes = new JobTimes { CreationTime = DateTime.Now, ModificationTime = DateTime.Now };
            OwnerName = Environment.UserName;
        }

        public Guid JobId { get; }
        public string DisplayName { get; }
        public string Description { get; set; }
        public JobType JobType { get; }
        public JobState State { get; private set; } = JobState.Suspended;
        public JobTimes JobTimes { get; }
        public JobProgress Progress { get; } = new JobProgress();
        public BitsError Error { get; private set; }
        public ulong ErrorCount { get; private set; }
        public string OwnerName { get; }
        public JobPriority Priority { get; set; } = JobPriority.Normal;
        public uint NoProgressTimeout { get; set; }

        public void AddFile(string remoteName, string localName)
        {
            _files.Add(new BitsFile(remoteName, localName));
            Touch();
        }

        public IEnumerable<BitsFile> EnumFiles()
        {
            return _files.ToList();
        }

        public void Resume()
        {
            if (!_files.Any())
            {
                throw new InvalidOperationException("The job has no file.");
            }
            if (State != JobState.Suspended && State != JobState.Error && State != JobState.TransientError)
            {
                return;
            }
            State = JobState.Queued;
            Task.Run(TransferAsync);
        }

        public void Complete()
        {
            if (State != JobState.Transferred)
            {
                throw new InvalidOperationException($"A job in state {State} cannot be completed.");
            }
            foreach (var file in _files)
            {
                if (File.Exists(file.LocalName))
                {
                    File.Delete(file.LocalName);
                }
                File.Move(file.TemporaryName, file.LocalName);
            }
            State = JobState.Acknowledged;
            Touch();
        }

        public void Cancel()
        {
            State = JobState.Cancelled;
            foreach (var file in _files.Where(f => File.Exists(f.TemporaryName)))
            {
                File.Delete(file.TemporaryName);
            }
            Touch();
        }

        private async Task TransferAsync()
        {
            State = JobState.Connecting;
            try
            {
                using (var client = new HttpClient())
                {
                    foreach (var file in _files)
                    {
                        if (!Uri.TryCreate(file.RemoteName, UriKind.Absolute, out var remote) || remote.IsFile || remote.IsUnc)
                        {
                            File.Copy(file.RemoteName, file.TemporaryName, true);
                            Progress.BytesTotal += (ulong)new FileInfo(file.RemoteName).Length;
                            Progress.BytesTransferred = Progress.BytesTotal;
                            continue;
                        }
                        using (var response = await client.GetAsync(file.RemoteName, HttpCompletionOption.ResponseHeadersRead))
                        {
                            response.EnsureSuccessStatusCode();
                            Progress.BytesTotal += (ulong)(response.Content.Headers.ContentLength ?? 0);
                            State = JobState.Transferring;
                            using (var source = await response.Content.ReadAsStreamAsync())
                            using (var destination = File.Create(file.TemporaryName))
                            {
                                var buffer = new byte[81920];
                                int read;
                                while ((read = await source.ReadAsync(buffer, 0, buffer.Length)) > 0 && State != JobState.Cancelled)
                                {
                                    await destination.WriteAsync(buffer, 0, read);
                                    Progress.BytesTransferred += (ulong)read;
                                }
                            }
                        }
                    }
                }
                if (State == JobState.Cancelled)
                {
                    return;
                }
                State = JobState.Transferred;
                JobTimes.TransferCompletionTime = DateTime.Now;
                Touch();
                Transferred?.Invoke(this, new NotificationEventArgs(this));
            }
            catch (Exception e)
            {
                ErrorCount++;
                Error = new BitsError(e.Message, _files.FirstOrDefault());
                State = e is HttpRequestException || e is FileNotFoundException ? JobState.Error : JobState.TransientError;
                Touch();
            }
        }

        private void Touch()
        {
            JobTimes.ModificationTime = DateTime.Now;
        }
    }

    public class BitsFile
    {
        internal BitsFile(string remoteName, string localName)
        {
            RemoteName = remoteName;
            LocalName = localName;
        }

        public string RemoteName { get; }
        public string LocalName { get; }
        internal string TemporaryName => LocalName + ".bits.tmp";
    }

    public class JobTimes
    {
        public DateTime CreationTime { get; internal set; }
        public DateTime ModificationTime { get; internal set; }
        public DateTime TransferCompletionTime { get; internal set; }
    }

    public class JobProgress
    {
        public ulong BytesTotal { get; internal set; }
        public ulong BytesTransferred { get; internal set; }
    }

    public class BitsError
    {
        internal BitsError(string description, BitsFile file)
        {
            Description = description;
            File = file;
        }

        public string Description { get; }
        public string ContextDescription => "Remote server";
        public int ErrorCode => -1;
        public string ErrorContext => "RemoteFile";
        public BitsFile File { get; }
        public string Protocol => "http";
    }
}
