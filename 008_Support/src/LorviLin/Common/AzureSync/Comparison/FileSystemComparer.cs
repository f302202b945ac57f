/*
 * Turns three snapshots of the library into sync actions: remote files, local files and the index
 * written after the last sync. GenerateTuples lines them up into one StorageUnitTriple per
 * relative path. Remote entries seed the list, and local and last-sync entries either join a
 * triple with the same path or start a new one. Each triple then chooses its own action. When no
 * triple has a last-sync entry, every triple uses GetActionWhenLocalIndexIsNull instead of
 * GetAction.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class FileSystemComparer
    {
        private readonly IList<LibraryStorageUnit> _currentDistantFiles;
        private readonly IList<LibraryStorageUnit> _currentLocalFiles;
        private readonly IList<LibraryStorageUnit> _filesAfterLastSync;
        private readonly StorageUnitTripleFactory _storageUnitTripleFactory;

        public FileSystemComparer(IList<LibraryStorageUnit> currentDistantFiles, IList<LibraryStorageUnit> currentLocalFiles,
            IList<LibraryStorageUnit> filesAfterLastSync, StorageUnitTripleFactory storageUnitTripleFactory)
        {
            _currentDistantFiles = currentDistantFiles;
            _currentLocalFiles = currentLocalFiles;
            _filesAfterLastSync = filesAfterLastSync;
            _storageUnitTripleFactory = storageUnitTripleFactory;
        }

        public List<ISyncAction> GetSyncActions()
        {
            Console.WriteLine("Library Comparison - Start");
            var fileSyncActions = new List<ISyncAction>();
            List<StorageUnitTriple> fileTuples = GenerateTuples();
            // If the LastSyncIndex is empty all local files will be deleted.
            // It may be caused by a wrong index deserialisation so this is an extra security.
            bool needToSynchronizeEverything = fileTuples.All(tuple => tuple.LastSync == null);

            // All is also true for an empty list, but then this loop adds nothing and zero actions
            // are returned.
            foreach (StorageUnitTriple fileTuple in fileTuples)
            {
                if (needToSynchronizeEverything)
                {
                    // This method never returns null, so in this mode every path yields an action,
                    // and every file with a remote copy is downloaded again.
                    ISyncAction action = fileTuple.GetActionWhenLocalIndexIsNull();
                    fileSyncActions.Add(action);
                }
                else
                {
                    ISyncAction fileSyncAction = fileTuple.GetAction();
                    // GetAction returns null when nothing is to be done, e.g. a path whose only
                    // entry is its last-sync record.
                    if (fileSyncAction != null)
                    {
                        fileSyncActions.Add(fileSyncAction);
                    }
                }
            }

            Console.WriteLine(string.Format("Library Comparison - End - {0} actions to sync", fileSyncActions.Count));
            return fileSyncActions;
        }

        private List<StorageUnitTriple> GenerateTuples()
        {
            // Each remote entry starts its own triple; if two remote entries share a path, the
            // SingleOrDefault calls below throw for that path.
            var storageUnitTriples = _currentDistantFiles.Select(unit => _storageUnitTripleFactory.FromDistant(unit)).ToList();

            foreach (var localFile in _currentLocalFiles)
            {
                // Only triples with a remote side are searched, so a local file joins by exact,
                // case-sensitive path or becomes a local-only triple.
                StorageUnitTriple storageUnitTriple = storageUnitTriples.SingleOrDefault(tuple => tuple.Distant != null && tuple.Distant.SamePathThan(localFile));

                if (storageUnitTriple == null)
                {
                    storageUnitTriples.Add(_storageUnitTripleFactory.Fromlocal(localFile));
                }
                else
                {
                    storageUnitTriple.Local = localFile;
                }
            }
            foreach (var lastSyncFile in _filesAfterLastSync)
            {
                // && binds tighter than ||, so this matches a triple whose remote side or local
                // side has the same path as the last-sync entry.
                StorageUnitTriple storageUnitTriple = storageUnitTriples.SingleOrDefault(tuple => 
                tuple.Distant != null && tuple.Distant.SamePathThan(lastSyncFile) || (tuple.Local != null && tuple.Local.SamePathThan(lastSyncFile)));

                if (storageUnitTriple == null)
                {
                    storageUnitTriples.Add(_storageUnitTripleFactory.FromLastSync(lastSyncFile));
                }
                else
                {
                    storageUnitTriple.LastSync = lastSyncFile;
                }
            }

            return storageUnitTriples;
        }
    }
}
