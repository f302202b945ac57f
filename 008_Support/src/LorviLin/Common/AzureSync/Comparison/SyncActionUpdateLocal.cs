/*
 * Overwrites the local copy with the remote blob through Blob.UpdateLocal, which downloads to the
 * same path as a first download. Any exception is caught and printed.
 */
using System;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class SyncActionUpdateLocal : ISyncAction
    {
        private readonly Blob _blob;

        public SyncActionUpdateLocal(Blob blob)
        {
            _blob = blob;
        }

        public void Execute(string localRootPath)
        {
            try
            {
                _blob.UpdateLocal(localRootPath);
            }
            catch (Exception e)
            {
                Console.WriteLine("Error " + e.Message);
            }
        }
    }
}
