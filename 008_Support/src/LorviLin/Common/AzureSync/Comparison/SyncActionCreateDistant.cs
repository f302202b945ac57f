/*
 * Uploads a file that exists only locally through Blob.Create; the base Execute catches and prints
 * any failure.
 */
using System;
using System.IO;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class SyncActionCreateDistant : AdminSyncAction
    {
        public SyncActionCreateDistant(Blob blob) : base(blob)
        {
        }

        protected override void ExecuteBlobAction(string localRootPath)
        {
            Blob.Create(localRootPath);
        }
    }
}
