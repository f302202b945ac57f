namespace LorviLin.Common.RepositoryManagement
{
    /// <summary>How a file of the working tree differs from the last saved version (git status).</summary>
    public enum ChangeType
    {
        Unmodified = 0,
        Added,
        Deleted,
        Modified,
        Renamed
    }
}
