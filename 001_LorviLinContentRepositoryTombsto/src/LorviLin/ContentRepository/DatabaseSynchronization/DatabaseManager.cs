using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LorviLin.Common;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.ContentRepository.Tombstone;

namespace LorviLin.ContentRepository.DatabaseSynchronization
{
    /// <summary>
    /// A database folder holds one "N.sqlite" file per version N; the folder's name is the
    /// database's name. The newest version is the one in use.
    /// </summary>
    internal static class DatabaseManager
    {
        private const string SqliteFileNamePattern = "*.sqlite";

        /// <summary>
        /// The local databases handed out by GetLocalDatabase, by name, for the export.
        /// </summary>
        private static readonly ConcurrentDictionary<string, IDatabase> LocalDatabases = new ConcurrentDictionary<string, IDatabase>();

        private static string _exportedFileName;

        public static IEnumerable<IDatabase> EnumerateDatabases(IFolder folder)
        {
            return folder.EnumerateFiles(SqliteFileNamePattern).Select(file => (IDatabase)new DatabaseFile(file)).ToList();
        }

        /// <summary>
        /// The newest version in the folder, or null when it holds none.
        /// </summary>
        public static IDatabase GetDatabase(IFolder folder)
        {
            return EnumerateDatabases(folder).OrderByDescending(database => database.Version).FirstOrDefault();
        }

        /// <summary>
        /// Without a local file yet, a database with no version stands for it, so that the first
        /// update downloads the remote one.
        /// </summary>
        public static IDatabase GetLocalDatabase(ITombstoneDatabase database)
        {
            var localFolder = new LocalFolder(database.PathToParentFolderLocally);
            var localDatabase = (localFolder.Exists ? GetDatabase(localFolder) : null)
                                ?? new DatabaseFile(new LocalFile(Path.Combine(database.PathToParentFolderLocally, database.Name)), null);
            LocalDatabases[database.Name] = localDatabase;
            return localDatabase;
        }

        /// <summary>
        /// The library folder is the remote copy; without one, the folder in the configuration.
        /// </summary>
        public static void UpdateLocalDatabase(ITombstoneDatabase database)
        {
            var remoteFolder = database.ParentFolderInLibrary
                               ?? (database.PathToParentFolderInConfig != null ? new LocalFolder(database.PathToParentFolderInConfig) : null);
            new DatabaseSynchronizer(GetLocalDatabase(database), remoteFolder).Pull();
        }

        /// <summary>
        /// Copies the local database into the remote folder as the next version, so that every
        /// user's next update takes it. Once the copy is made it can no longer be canceled.
        /// </summary>
        public static void ExportDatabase(string databaseName, IFolder tombstoneRemoteFolder, IEnumerable<StructuredPath> libaryRoots, ICancellable cancellable)
        {
            var localDatabase = LocalDatabases[databaseName];
            var nextVersion = (GetDatabase(tombstoneRemoteFolder)?.Version ?? 0) + 1;
            _exportedFileName = Path.Combine(tombstoneRemoteFolder.FullName, nextVersion + ".sqlite");
            Log.Info($"[TombstoneExport] exporting {localDatabase.FullName} to {_exportedFileName}");
            localDatabase.File.CopyTo(_exportedFileName);
            cancellable.DisableCancel();
            _exportedFileName = null;
        }

        /// <summary>
        /// Removes what a canceled export had already written.
        /// </summary>
        public static void CleanAfterCanceledExport()
        {
            if (_exportedFileName != null && System.IO.File.Exists(_exportedFileName))
            {
                System.IO.File.Delete(_exportedFileName);
            }
            _exportedFileName = null;
        }

        private class DatabaseFile : IDatabase
        {
            public DatabaseFile(IFile file) : this(file, long.TryParse(Path.GetFileNameWithoutExtension(file.Name), out var version) ? version : (long?)null)
            {
            }

            public DatabaseFile(IFile file, long? version)
            {
                File = file;
                Version = version;
            }

            public string DirectoryPath => Path.GetDirectoryName(FullName);
            public string FullName => File.FullName;
            public string FileName => File.Name;
            public string FriendlyName => Path.GetFileName(DirectoryPath);
            public long? Version { get; }
            public IFile File { get; }
            public void Delete() => File.Delete();
        }
    }
}
