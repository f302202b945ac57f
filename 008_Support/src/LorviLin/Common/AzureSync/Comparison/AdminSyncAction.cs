/*
 * Base for the actions that change the remote copy: Execute runs the subclass's blob step and
 * catches any exception, printing its message so the next action in the list still runs.
 */
using System;

namespace LorviLin.Common.AzureSync.Comparison
{
    public abstract class AdminSyncAction : ISyncAction
    {
        protected readonly Blob Blob;

        protected AdminSyncAction(Blob blob)
        {
            Blob = blob;
        }

        public void Execute(string localRootPath)
        {
            try
            {
                ExecuteBlobAction(localRootPath);
            }
            catch (Exception e)
            {
                Console.WriteLine("Error " + e.Message);
            }
        }

        protected abstract void ExecuteBlobAction(string localRootPath);
    }
}
