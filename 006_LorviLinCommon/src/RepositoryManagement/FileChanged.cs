namespace LorviLin.Common.RepositoryManagement
{
    /// <summary>A pending change of the repository: the file's path, relative to the repository, and how it changed.</summary>
    public class FileChanged
    {
        public FileChanged(string path, ChangeType changeType)
        {
            Path = path;
            ChangeType = changeType;
        }

        public string Path { get; }

        public ChangeType ChangeType { get; }
    }
}
