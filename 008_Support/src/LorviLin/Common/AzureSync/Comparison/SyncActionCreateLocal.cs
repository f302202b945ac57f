/*
 * Downloads a remote file that has no local copy through Blob.CreateLocal. It catches any
 * exception and prints its message, so the remaining actions still run.
 */
using System;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class SyncActionCreateLocal : ISyncAction
    {
        private readonly Blob _blob;

        public SyncActionCreateLocal(Blob blob)
        {
            _blob = blob;
        }

        public void Execute(string localRootPath)
        {
            try
            {
                _blob.CreateLocal(localRootPath);
            }
            catch (Exception e)
            {
                Console.WriteLine("Error " + e.Message);
            }
        }
    }
}
