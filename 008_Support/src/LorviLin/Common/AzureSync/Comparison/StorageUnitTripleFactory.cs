/*
 * Creates a StorageUnitTriple from one of the three snapshots and leaves the other two sides null
 * for FileSystemComparer to fill in. Each triple gets its own Blob, built from the unit's relative
 * path and the shared container, so its chosen action can reach both the local and the remote
 * copy.
 */
using System;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class StorageUnitTripleFactory
    {
        private readonly IIndexedBlobContainerWrapper _blobContainer;

        public StorageUnitTripleFactory(IIndexedBlobContainerWrapper blobContainer)
        {
            _blobContainer = blobContainer;
        }

        public StorageUnitTriple FromDistant(LibraryStorageUnit unit)
        {
            return new StorageUnitTriple(unit, null, null, new Blob(unit.RelativePath, _blobContainer));
        }

        public StorageUnitTriple Fromlocal(LibraryStorageUnit local)
        {
            return new StorageUnitTriple(null, local, null, new Blob(local.RelativePath, _blobContainer));
        }

        public StorageUnitTriple FromLastSync(LibraryStorageUnit lastSync)
        {
            return new StorageUnitTriple(null, null, lastSync, new Blob(lastSync.RelativePath, _blobContainer));
        }
    }
}
