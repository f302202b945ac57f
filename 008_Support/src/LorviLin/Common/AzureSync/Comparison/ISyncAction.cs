namespace LorviLin.Common.AzureSync.Comparison
{
    /// <summary>
    /// One step of a synchronization, run against the local library folder.
    /// </summary>
    public interface ISyncAction
    {
        void Execute(string localRootPath);
    }
}
