using System;
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class StorageUnitTriple
    {
        private readonly Blob _blob;

        public readonly LibraryStorageUnit Distant;
        public LibraryStorageUnit Local { get; set; }
        public LibraryStorageUnit LastSync { get; set; }

        private DateTimeOffset MostRecentDate =>
            GetNonNullStorageUnit().Max(unit => unit.LastModifiedDate);
        bool LocalIsNewest => Local != null && MostRecentDate == Local.LastModifiedDate;
        bool DistantIsNewest => Distant != null && MostRecentDate == Distant.LastModifiedDate;
        bool LastSyncIsNewest => LastSync != null && MostRecentDate == LastSync.LastModifiedDate;

        public StorageUnitTriple(LibraryStorageUnit distant, LibraryStorageUnit local, LibraryStorageUnit lastSync, Blob blob)
        {
            Distant = distant;
            Local = local;
            LastSync = lastSync;
            _blob = blob;
        }

        private IEnumerable<LibraryStorageUnit> GetNonNullStorageUnit()
        {
            var nonNullUnits = new List<LibraryStorageUnit>();
            if (Distant != null)
                nonNullUnits.Add(Distant);
            if (Local != null)
                nonNullUnits.Add(Local);
            if (LastSync != null)
                nonNullUnits.Add(LastSync);
            return nonNullUnits;
        }

        /// <summary>
        /// Some times the lastSync is null for no reason, when it happens all the file are deleted from the local library.
        /// This method enable to avoid this corner case.
        /// </summary>
        public ISyncAction GetActionWhenLocalIndexIsNull()
        {
            if (Local == null)
            {
                return new SyncActionCreateLocal(_blob);
            }
            // If we don't know the last sync it may be that it was aborted and local Modifications may be there.
            // As we are no sure of the previous point, we prefer to have files duplicated than lost.
            // When the file were not changed they are ignored.
            if (Distant != null)
            {
                return new SyncActionUpdateLocal(_blob);
            }
            return new SyncActionDeleteLocal(_blob);
        }

        public ISyncAction GetAction()
        {
            if (LocalIsNewest)
            {
                return GetActionWhenLocalIsNewest();
            }
            if (DistantIsNewest)
            {
                return GetActionWhenDistantIsNewest();
            }
            if (LastSyncIsNewest)
            {
                return GetActionWhenLastSyncIsNewest();
            }

            return null;
        }

        private ISyncAction GetActionWhenLocalIsNewest()
        {
            if (Distant == null)
            {
                return new SyncActionCreateDistant(_blob);
            }
            return new SyncActionUpdateDistant(_blob);
        }

        private ISyncAction GetActionWhenDistantIsNewest()
        {
            // Case when there was no previous sync
            if (LastSync == null)
            {
                if (Local == null)
                {
                    return new SyncActionCreateLocal(_blob);
                }
                return new SyncActionUpdateDistant(_blob);
            }

            if (Local == null)
            {
                return new SyncActionDeleteDistant(_blob);
            }
            return LastSync.LastModifiedDate < Local.LastModifiedDate
                ? (ISyncAction)new SyncActionUpdateDistant(_blob)
                : new SyncActionUpdateLocal(_blob);
        }

        /// <summary>
        /// The timestamp used for this while function may have been tampered with and generated conflict in the past.
        /// It's preferable to make sure that there was a distant file before deleting the local one.
        /// </summary>
        private ISyncAction GetActionWhenLastSyncIsNewest()
        {
            bool toDeleteLocalOnly = Local == null;
            bool toDeleteBoth = Distant == null;
            if (toDeleteBoth && !toDeleteLocalOnly)
            {
                return new SyncActionDeleteLocal(_blob);
            }
            if (!toDeleteBoth && toDeleteLocalOnly)
            {
                return new SyncActionDeleteDistant(_blob);
            }

            // If we do not know of delete one of the file, leave all things as they are,
            // So files already deleted in all system are ignored entirely.
            return null;
        }
    }
}
