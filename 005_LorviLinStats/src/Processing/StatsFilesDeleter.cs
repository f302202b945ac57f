/*
 * Deletes the stats files the server reported as processed. Each name is resolved against the
 * stats folder, and any name that lands outside that folder is skipped. A failure on one file is
 * logged at debug level and the loop goes on to the next, so a partial failure never stops the
 * remaining deletions.
 */
using System;
using System.IO;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileIO;
using LorviLin.Common.Logging;

namespace LorviLin.Stats.Processing
{
    public class StatsFilesDeleter : IStatsFilesDeleter
    {
        private readonly DirectoryInfo _statsFolder;

        public StatsFilesDeleter(DirectoryInfo statsFolder)
        {
            _statsFolder = statsFolder;
        }

        /// <summary>
        /// Names come from the server reply, so they are treated as relative to the stats folder
        /// rather than trusted as paths.
        /// </summary>
        public void Delete(System.Collections.Generic.IList<string> processedFileNames)
        {
            // An empty list returns at once, without any log lines.
            if (!processedFileNames.Any())
            {
                return;
            }

            Log.Info($"Deleting {processedFileNames.Count} stats files");

            foreach (var f in processedFileNames)
            {
                try
                {
                    // GetFullPath collapses ".." segments, so the folder check below sees the real
                    // target. A rooted name makes Combine return that name unchanged.
                    var filePath = Path.GetFullPath(Path.Combine(_statsFolder.FullName, f));
                    if (!IsInStatsFolder(filePath))
                    {
                        Log.Debug($"Skipping file {f} which is not in the stats folder.");
                        continue;
                    }
                    new FileInfo(filePath).SaferDelete();
                }
                catch (Exception)
                {
                    Log.Debug($"Failed to delete file {f}. Another process may have already deleted it.");
                }
            }

            Log.Info("Stats files deleted");
        }

        /// <summary>
        /// Checks the path by prefix. For folder "C:\Stats", the prefix is "C:\Stats\":
        /// "C:\Stats\a.json" passes, but "C:\StatsOld\a.json" and "C:\x.json" fail.
        /// </summary>
        private bool IsInStatsFolder(string filePath)
        {
            // The trailing separator is stripped and then exactly one is added back, so the prefix
            // is the same whether or not FullName ends with one.
            var folderPath = Path.GetFullPath(_statsFolder.FullName)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            // The length test rejects the folder path itself, which has nothing after the
            // separator.
            return filePath.StartsWith(folderPath, StringComparison.OrdinalIgnoreCase)
                && filePath.Length > folderPath.Length;
        }
    }
}
