/*
 * Drives one upload pass. It asks the finder for eligible files, splits them into groups of ten,
 * and for each group awaits the send and then deletes only the names the server confirms. Groups
 * run one after another, and a failure in one group is logged without stopping the groups that
 * follow.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.Common.Logging;

namespace LorviLin.Stats.Processing
{
    public class StatsProcessor
    {
        /// <summary>
        /// Group size. For example, 23 files give Ceiling(2.3) = 3 groups of 10, 10 and 3.
        /// </summary>
        private const int StatsFilesGroupSize = 10;

        private readonly IStatsSender _statsSender;
        private readonly IStatsFilesFinder _statsFilesFinder;
        private readonly IStatsFilesDeleter _statsFilesDeleter;

        public StatsProcessor(
            IStatsSender statsSender,
            IStatsFilesFinder statsFilesFinder,
            IStatsFilesDeleter statsFilesDeleter)
        {
            if (statsSender == null) throw new ArgumentNullException(nameof(statsSender));
            if (statsFilesFinder == null) throw new ArgumentNullException(nameof(statsFilesFinder));
            if (statsFilesDeleter == null) throw new ArgumentNullException(nameof(statsFilesDeleter));

            _statsSender = statsSender;
            _statsFilesFinder = statsFilesFinder;
            _statsFilesDeleter = statsFilesDeleter;
        }

        public async Task ProcessAsync()
        {
            var statsFilesToSend = _statsFilesFinder.GetFilesToSend();
            var totalFilesToSend = statsFilesToSend.Count;
            // The double division avoids integer truncation. Zero files give zero groups, so no
            // request is made.
            var groupsCount = Convert.ToInt32(Math.Ceiling(totalFilesToSend / (double)StatsFilesGroupSize));

            Log.Info($"Try to send {totalFilesToSend} statistics file(s) in {groupsCount} group(s)");

            for (var i = 0; i < groupsCount; i++)
            {
                // Group i takes the files at positions i*10 through i*10+9 of the newest-first
                // list.
                var statsFilesGroup = statsFilesToSend
                    .Skip(i * StatsFilesGroupSize)
                    .Take(StatsFilesGroupSize)
                    .ToList();

                // sequential groups
                await SendThenDeleteStatsAsync(statsFilesGroup);
            }
        }

        /// <summary>
        /// Any exception from sending or deleting is caught and logged here, so files in a failed
        /// group stay on disk and are picked up again on a later pass.
        /// </summary>
        private async Task SendThenDeleteStatsAsync(IList<FileInfo> statsFiles)
        {
            try
            {
                // Deletion follows only a successful send, and only the names returned by the
                // server are deleted, not the whole group.
                var processedFileNames = await _statsSender.SendStatsAsync(statsFiles.ToList());

                _statsFilesDeleter.Delete(processedFileNames);
            }
            catch (Exception e)
            {
                var fileNames = statsFiles.Select(f => f.Name);
                Log.Info($"Could not send stats files {string.Join(", ", fileNames)}", e);
            }
        }
    }
}
