/*
 * Removes the remote blob for a path through Blob.Delete; the local root passed to Execute is not
 * used.
 */
using System;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class SyncActionDeleteDistant : AdminSyncAction
    {
        public SyncActionDeleteDistant(Blob blob) : base(blob)
        {
        }

        protected override void ExecuteBlobAction(string localRootPath)
        {
            Blob.Delete();
        }
    }
}
