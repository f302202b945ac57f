using System;

namespace LorviLin.Common.RepositoryManagement
{
    /// <summary>A Git command on the configuration repository failed; the message holds what Git said.</summary>
    public class RepositoryManagerException : Exception
    {
        public RepositoryManagerException(string message) : base(message) { }

        public RepositoryManagerException(string message, Exception innerException) : base(message, innerException) { }
    }

    /// <summary>Git is not installed (no git executable on the PATH).</summary>
    public class RepositoryManagerNotFoundException : RepositoryManagerException
    {
        public RepositoryManagerNotFoundException(string message) : base(message) { }
    }

    /// <summary>The folder is not inside a Git repository.</summary>
    public class NotInRepositoryException : RepositoryManagerException
    {
        public NotInRepositoryException(string message) : base(message) { }
    }
}
