using LorviLin.Common.Bits;
using LorviLin.Common.Helpers;
using SharpBits.Base;

namespace LorviLin.ContentRepository.Bits
{
    /// <summary>
    /// The BITS jobs that download new versions of tombstone databases. A finished transfer is
    /// completed at once, which puts the file in place.
    /// </summary>
    public class TombstoneBitsManager : LorvilinBitsManager
    {
        private const string JobName = "LorviLin Tombstone Update Job";

        /// <summary>
        /// A new manager each time, because the jobs it lists change (see LorvilinBitsManager).
        /// </summary>
        public static TombstoneBitsManager Instance => new TombstoneBitsManager();

        private TombstoneBitsManager() : base(new TombstoneJobStateProcessor(), JobName)
        {
            AddDownloadFinishedHandlers((sender, args) => SelectLorviLinJobs(new[] { args.Job }).ForEach(ProcessJob));
        }

        public BitsJobAdapter LaunchDownloadJob(StructuredPath remoteFile, string localFile)
        {
            var job = CreateJob(JobType.Download);
            job.AddFile(remoteFile.PathAsString, localFile);
            // BITS creates jobs suspended.
            job.Resume();
            return job;
        }

        private class TombstoneJobStateProcessor : DownloadJobStateProcessorBase
        {
            protected override void AfterComplete(BitsJobAdapter job)
            {
                job.Log("tombstone database downloaded");
            }
        }
    }
}
