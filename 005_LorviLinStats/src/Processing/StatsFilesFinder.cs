/*
 * Picks the stats files that are ready to upload. A file qualifies when its name starts with the
 * application name, its extension is ".json" in any case, and it has not been written for more
 * than a day. The result is sorted newest first, so when StatsProcessor splits it into groups, the
 * first group holds the most recent files.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace LorviLin.Stats.Processing
{
    public class StatsFilesFinder : IStatsFilesFinder
    {
        /// <summary>
        /// SessionStatsPersister rewrites a session file on every tracked action, so a file only
        /// qualifies after 24 hours with no writes.
        /// </summary>
        private static readonly TimeSpan OnlySendFilesOlderThan = new TimeSpan(24, 0, 0);

        private readonly DirectoryInfo _statsFolder;
        private readonly string _applicationName;

        public StatsFilesFinder(DirectoryInfo statsFolder, string applicationName)
        {
            _statsFolder = statsFolder;
            _applicationName = applicationName;
        }

        public IList<FileInfo> GetFilesToSend()
        {
            return _statsFolder
                .EnumerateFiles()
                .Where(ShouldSendFile)
                .OrderByDescending(f => f.LastWriteTimeUtc)
                .ToList();
        }

        private bool ShouldSendFile(FileInfo file)
        {
            // This matches the Session.Application prefix that SessionStatsPersister puts at the
            // start of each file name.
            if(! file.Name.StartsWith(_applicationName))
            {
                return false;
            }

            if (!(Path.HasExtension(file.Name)
                && string.Equals(Path.GetExtension(file.Name), ".json", StringComparison.CurrentCultureIgnoreCase)))
            {
                return false;
            }
            
            // Strictly greater: a file last written 25 hours ago is sent, while one written 23
            // hours ago waits for a later run.
            return (DateTime.UtcNow - file.LastWriteTimeUtc) > OnlySendFilesOlderThan;
        }
    }
}
