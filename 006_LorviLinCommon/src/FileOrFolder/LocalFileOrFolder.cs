using System;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.FileOrFolder
{
    /// <summary>
    /// Base of the files and folders on disk, held by their path.
    /// </summary>
    public abstract class LocalFileOrFolder : IFileOrFolder
    {
        public string Path { get; }

        protected LocalFileOrFolder(string path)
        {
            Path = path;
        }

        public abstract string Name { get; }
        public abstract string FullName { get; }
        public abstract DateTime ModificationDate { get; }
        public abstract DateTime CreationDate { get; }
        public abstract bool Exists { get; }
        public abstract string LastEditor { get; }
        public abstract IFolder Parent { get; }
        public abstract void Delete();
        public abstract void CopyTo(string destination);
        protected abstract StructuredPath GetNewPath(string newNodeName);
        protected abstract void MoveTo(string newPath);

        /// <summary>
        /// Renames within the same folder; an item already holding the new name stops it.
        /// </summary>
        public StructuredPath RenameNode(string newNodeName)
        {
            var newPath = GetNewPath(newNodeName);
            if (System.IO.File.Exists(newPath.PathAsString) || System.IO.Directory.Exists(newPath.PathAsString))
            {
                PathHelper.ThrowExistingItemException(newPath);
            }
            MoveTo(newPath.PathAsString);
            return newPath;
        }

        public void MoveNode(string newPathAsString)
        {
            MoveTo(newPathAsString);
        }
    }
}
