/*
 * Runs one full sync between a local library folder and a blob container. It reads the remote list
 * from the container's index, scans the local folder and loads the last-sync index kept as
 * IndexLocal.json in that folder. FileSystemComparer turns these three lists into actions, which
 * run in order. Both indexes are rewritten only after the actions have run, so the local index
 * describes the folder as the sync left it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Newtonsoft.Json;
using LorviLin.Common.AzureSync.Comparison;
using LorviLin.Common.Serialization;

namespace LorviLin.Common.AzureSync
{
    public class Synchronizer
    {
        private readonly IIndexedBlobContainerWrapper _blobContainer;
        private readonly DirectoryInfo _localRootDirectory;

        public Synchronizer(IIndexedBlobContainerWrapper blobContainerWrapper, DirectoryInfo localLibrary)
        {
            _blobContainer = blobContainerWrapper;
            _localRootDirectory = localLibrary;
        }

        public void Synchronize()
        {
            List<LibraryStorageUnit> currentDistantLibrary = _blobContainer.GetDistantLibraryFromIndex();
            List<LibraryStorageUnit> currentLocalLibrary = GetLocalLibrary();
            // A missing or unreadable index comes back as an empty list, which sends every path
            // through the comparer's GetActionWhenLocalIndexIsNull branch.
            List<LibraryStorageUnit> lastSyncIndex = GetLastSyncIndex() ?? new List<LibraryStorageUnit>();

            var fileSystemComparer = new FileSystemComparer(currentDistantLibrary, currentLocalLibrary, lastSyncIndex, new StorageUnitTripleFactory(_blobContainer));
            List<ISyncAction> syncActions = fileSystemComparer.GetSyncActions();

            if (syncActions.Count > 0)
                ExecuteSynchronizationActions(syncActions);

            // The indexes are rewritten even when no action ran, so the recorded sync time is
            // refreshed on every run.
            GenerateIndexes();
        }

        private void GenerateIndexes()
        {
            SerializeLocalIndex(GetLocalLibrary());
            _blobContainer.GenerateDistantIndex();
        }

        private void ExecuteSynchronizationActions(List<ISyncAction> syncActions)
        {
            Console.WriteLine("Synchronization Actions - Start");
            foreach (ISyncAction syncAction in syncActions)
            {

                // Each action catches its own exceptions, so one failing file does not stop this
                // loop.
                syncAction.Execute(_localRootDirectory.FullName);
            }
            Console.WriteLine("Synchronization Actions - End");
        }

        private List<LibraryStorageUnit> GetLocalLibrary()
        {
            DirectoryInfo localLibrary = _localRootDirectory;
            Console.WriteLine("Getting local Library - " + localLibrary.FullName);
            var localFiles = new List<LibraryStorageUnit>();
            if (!Directory.Exists(localLibrary.FullName))
            {
                // Creating the root first lets a new, empty library be filled entirely by
                // downloads.
                Directory.CreateDirectory(localLibrary.FullName);
            }
            foreach (var file in localLibrary.GetFiles("*", SearchOption.AllDirectories))
            {
                // The match is on the file name alone, so a file named IndexLocal.json in any
                // subfolder is skipped too.
                if (file.Name != "IndexLocal.json")
                {
                    // Cuts off the root prefix, turns backslashes into forward slashes and drops
                    // the leading slash: C:\lib\docs\a.txt under C:\lib becomes docs/a.txt.
                    var relativePath = file.FullName.Substring(localLibrary.FullName.Length).Replace("\\", "/").Substring(1);
                    // LastWriteTime is a local time; the implicit conversion to DateTimeOffset
                    // attaches the machine's offset.
                    localFiles.Add(new LibraryStorageUnit(relativePath, file.LastWriteTime));
                }
            }
            return localFiles;
        }

        private List<LibraryStorageUnit> GetLastSyncIndex()
        {
            try
            {
                string indexFile = Path.Combine(_localRootDirectory.FullName, "IndexLocal.json");
                if (!File.Exists(indexFile))
                {
                    return new List<LibraryStorageUnit>();
                }

                var serialisationService = new JsonFileSerializationService();
                return serialisationService.LoadFrom<List<LibraryStorageUnit>>(indexFile);
            }
            catch (Exception)
            {
                // Any load failure is treated the same as having no index.
                return new List<LibraryStorageUnit>();
            }
        }

        private void SerializeLocalIndex(List<LibraryStorageUnit> localLibrary)
        {
            Console.WriteLine("Generate local Index - Start");

            // Every entry is stamped with this moment instead of its file time. On the next run, a
            // file written after the sync is newer than its last-sync record and gets uploaded. An
            // untouched file is older than its record, so with an unchanged remote copy nothing
            // happens.
            var dateSync = DateTimeOffset.Now;

            string localIndexFile = Path.Combine(_localRootDirectory.FullName, "IndexLocal.json");
            localLibrary.ForEach(storageUnit => storageUnit.LastModifiedDate = dateSync);
            string data = JsonConvert.SerializeObject(localLibrary, Formatting.Indented);
            // File.CreateText replaces any existing index file.
            using (StreamWriter sw = File.CreateText(localIndexFile))
            {
                sw.Write(data);
            }
            Console.WriteLine("Generate local Index - End");
        }
    }
}
