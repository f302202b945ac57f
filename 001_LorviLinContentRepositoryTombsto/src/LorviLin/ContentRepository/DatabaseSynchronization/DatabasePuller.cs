/*
 * Keeps a local database copy in step with a remote folder. It first checks that the remote
 * database is newer than the local one and newer than any copy already in the local directory. It
 * then starts a download into the local database's directory. Non-SharePoint sources go through a
 * BITS job, after making sure the BITS service is running. SharePoint sources are copied on a
 * thread-pool task. Removing old copies is a separate call that compares versions within the local
 * directory, so the caller decides whether download or cleanup comes first.
 */
using System;
using LorviLin.Common.Bits;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.ContentRepository.Bits;
using IO = System.IO.Path;
using Path = LorviLin.Common.Helpers.PathHelper;
using static System.Threading.Tasks.Task;
using System.Linq;

namespace LorviLin.ContentRepository.DatabaseSynchronization
{
    internal static class DatabasePuller
    {
        /// <summary>
        /// Deletes each database in the local directory whose version is strictly lower than the
        /// local one. A comparison of nullable longs is false when either side is null. So nothing
        /// is deleted when the local version is null, and databases with no version are kept.
        /// </summary>
        public static void DeleteOldDatabases(IDatabase localDatabase)
        {
            foreach(var database in DatabaseManager.EnumerateDatabases(new LocalFolder(localDatabase.DirectoryPath)).Where(database => database.Version < localDatabase.Version))
            {
                Log.Info($"[TombstoneUpdate] deleting database {database.FullName}");
                database.Delete();
            }
        }

        /// <summary>
        /// Discards the returned job; callers that need to track the BITS download use the internal
        /// variant.
        /// </summary>
        public static void StartUpdateDownloadIfNeeded(IDatabase localDatabase, IFolder remoteDatabaseFolder)
            => StartUpdateDownloadIfNeededInternal(localDatabase, remoteDatabaseFolder);

        /// <summary>
        /// Returns a job only when a new BITS download is launched. It returns null when no update
        /// is needed, when BITS cannot start, when a job for the same file already exists, and for
        /// SharePoint copies, which are not tracked.
        /// </summary>
        internal static BitsJobAdapter StartUpdateDownloadIfNeededInternal(IDatabase localDatabase, IFolder remoteDatabaseFolder)
        {
            var localFriendlyName = localDatabase.FriendlyName;
            if(!IsUpdateNeeded(localDatabase, remoteDatabaseFolder, localFriendlyName))
            {
                return null;
            }

            var remoteDatabase = DatabaseManager.GetDatabase(remoteDatabaseFolder);
            var localDatabaseDestination = IO.Combine(localDatabase.DirectoryPath, remoteDatabase.FileName);
            // SharePoint paths bypass BITS and are copied with a plain file copy on a background
            // task.
            if(!Path.IsSharePointPath(remoteDatabase.FullName))
            {
                if(!BitsService.StartBits())
                {
                    Log.Error("[TombstoneUpdate] Bit Service not running");
                    return null;
                }
                return LaunchBitsDownloadJob(TombstoneBitsManager.Instance, localDatabaseDestination, remoteDatabase, localFriendlyName);
            }

            LauchBackgroundDownloadJob(localDatabaseDestination, remoteDatabase);
            return null;
        }

        private static bool IsUpdateNeeded(IDatabase localDatabase, IFolder remoteDatabaseFolder, string localFriendlyName)
        {
            if(remoteDatabaseFolder == null)
            {
                Log.Info($"[TombstoneUpdate] Database {localFriendlyName} does not correspond to any remote database");
                return false;
            }

            if(!remoteDatabaseFolder.Exists)
            {
                Log.Info($"[TombstoneUpdate] remote folder {remoteDatabaseFolder} does not exist");
                return false;
            }

            var remoteDatabase = DatabaseManager.GetDatabase(remoteDatabaseFolder);
            // A remote database with no version never triggers a download. A null local version
            // makes the comparison false, so any remote database that has a version counts as
            // newer.
            if(!remoteDatabase.Version.HasValue || remoteDatabase.Version <= localDatabase.Version)
            {
                Log.Info($"[TombstoneUpdate] Local database {localFriendlyName} is up to date");
                return false;
            }

            var recentDatabasesAlreadyDownloaded = DatabaseManager.EnumerateDatabases(new LocalFolder(localDatabase.DirectoryPath));
            // Skips the download when a copy at least as new is already in the local directory.
            // For example, with local 5 and remote 7, an existing version 7 file stops a second
            // download.
            if(recentDatabasesAlreadyDownloaded.Any(database => database.Version >= remoteDatabase.Version))
            {
                Log.Info($"[TombstoneUpdate] a more recent database {localFriendlyName} has been downloaded in the meantime");
                return false;
            }

            return true;
        }

        private static void LauchBackgroundDownloadJob(string localDatabaseDestination, IDatabase remoteDatabase)
        {
            Log.Info($"[TombstoneUpdate] Found remote database {remoteDatabase.FriendlyName} with version {remoteDatabase.Version}");
            // Run is Task.Run through the static import and is not awaited. The method returns
            // before the copy finishes, and any exception is caught and logged inside the task
            // rather than reaching the caller.
            Run(() =>
            {
                try
                {
                    remoteDatabase.File.CopyTo(localDatabaseDestination);
                    Log.Info($"[TombstoneUpdate] {remoteDatabase.FriendlyName} (version {remoteDatabase.Version}) successfully downloaded");
                }
                catch(Exception e)
                {
                    Log.Error($"[TombstoneUpdate] Could not download {remoteDatabase.FriendlyName} (version {remoteDatabase.Version})", e);
                }
            });
        }

        private static BitsJobAdapter LaunchBitsDownloadJob(TombstoneBitsManager jobManager, string localDatabaseDestination,
            IDatabase remoteDatabase, string localFriendlyName)
        {
            Log.Info($"[TombstoneUpdate] Found remote database {remoteDatabase.FriendlyName} with version {remoteDatabase.Version}");

            // Avoids queuing a second job for a remote file that the manager already has a job
            // for, matched by full name.
            if(jobManager.Jobs().Any(j => j.RemoteFileName == remoteDatabase.FullName))
            {
                Log.Info($"[TombstoneUpdate] Newest database {localFriendlyName} is already being downloaded");
                return null;
            }

            var databaseReference = remoteDatabase.FullName.ToStructuredPath();
            Log.Info($"[TombstoneUpdate] launching download job : {databaseReference} will be copied to {localDatabaseDestination}");

            var job = jobManager.LaunchDownloadJob(databaseReference, localDatabaseDestination);
            return job;
        }
    }
}
