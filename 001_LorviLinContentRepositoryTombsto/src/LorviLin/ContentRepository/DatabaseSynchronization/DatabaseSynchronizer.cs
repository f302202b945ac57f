/*
 * Binds one local database to its remote folder and pulls updates: it starts any needed download,
 * then deletes older local copies. Cleanup does not wait for the download, and PullAsync runs the
 * same steps on the thread pool.
 */
using System.Threading.Tasks;
using LorviLin.Common.FileOrFolder;
using static System.Threading.Tasks.Task;

namespace LorviLin.ContentRepository.DatabaseSynchronization
{
    internal class DatabaseSynchronizer
    {
        private readonly IDatabase _localDatabase;
        private readonly IFolder _remoteDatabaseFolder;

        public DatabaseSynchronizer(IDatabase localDatabase, IFolder remoteDatabaseFolder)
        {
            _localDatabase = localDatabase;
            _remoteDatabaseFolder = remoteDatabaseFolder;
        }

        public async Task PullAsync() => await Run(() => Pull());

        public void Pull()
        {
            DatabasePuller.StartUpdateDownloadIfNeeded(_localDatabase, _remoteDatabaseFolder);
            DatabasePuller.DeleteOldDatabases(_localDatabase);
        }
    }
}
