/*
 * Builds a StatsProcessor from user info. The finder and the deleter share one stats folder, and
 * the finder's name filter uses the same application name that Session stamps onto the files it
 * creates.
 */
using System.IO;
using LorviLin.Common.Config;

namespace LorviLin.Stats.Processing
{
    public class StatsProcessorFactory
    {
        public static StatsProcessor Create(Tracking.IUserInfoForStats userinfo)
        {
            var sender = new StatsSender(userinfo.Mail, userinfo.CodeClient, userinfo.UsageStatisticsDeactivated);
            // FileSystem.Stats is the folder that SessionStatsPersister writes to, so the finder
            // scans, and the deleter removes from, the same place.
            var statsFolders = new DirectoryInfo(FileSystem.Stats);
            var finder = new StatsFilesFinder(statsFolders, Common.OfficeAppTypeFinder.GetApplicationName);
            var deleter = new StatsFilesDeleter(statsFolders);

            return new StatsProcessor(sender, finder, deleter);
        }
    }
}
