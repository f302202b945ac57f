/*
 * Re-uploads a local file over its existing remote blob through Blob.Update; the base Execute
 * catches and prints any failure.
 */
using System;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class SyncActionUpdateDistant : AdminSyncAction
    {
        public SyncActionUpdateDistant(Blob blob) : base(blob)
        {
        }

        protected override void ExecuteBlobAction(string localRootPath)
        {
            Blob.Update(localRootPath);
        }
    }
}
