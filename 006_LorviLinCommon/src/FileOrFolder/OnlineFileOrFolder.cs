/*
 * Base class for online files and folders. It holds the storage, the path relative to the storage
 * root and a callback. Rename and move build the target relative path and throw if another item is
 * already there. They then call the subclass hook, and afterwards the callback. Name and FullName
 * are derived from the relative path.
 */
using System;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.OnlineFileStorage;

namespace LorviLin.Common.FileOrFolder
{
    public abstract class OnlineFileOrFolder : IFileOrFolder
    {
        protected readonly UrlLikePath RelativePath;
        /// <summary>
        /// Invoked after each successful rename or move; the constructor rejects null, so it can
        /// always be called.
        /// </summary>
        protected readonly Action EditPathCallback;
        protected readonly IOnlineFileStorageWrapper OnlineFileStorage;

        protected OnlineFileOrFolder(IOnlineFileStorageWrapper onlineFileStorage, UrlLikePath relativePath, Action editCallback)
        {
            OnlineFileStorage = onlineFileStorage;
            RelativePath = relativePath;
            EditPathCallback = editCallback ?? throw new ArgumentNullException(nameof(editCallback));
        }
        #region IFileOrFolder Implementation
        public string Name => RelativePath.FileOrFolderName;
        /// <summary>
        /// The absolute path, formed by combining the storage root with the relative path.
        /// </summary>
        public string FullName => OnlineFileStorage.Path.Combine(RelativePath).ToString();
        public abstract DateTime ModificationDate { get; }
        public abstract DateTime CreationDate { get; }
        public abstract bool Exists { get; }
        public string LastEditor => null;
        /// <summary>
        /// The parent is built from the absolute path through the OnlineFolder constructor that
        /// turns it back into a relative path and uses a no-op callback.
        /// </summary>
        public IFolder Parent => new OnlineFolder(OnlineFileStorage, (UrlLikePath)FullName.ToStructuredPath().Parent());

        public StructuredPath RenameNode(string newNodeName)
        {
            string newName = GetNewFileOrFolderName(newNodeName);
            // A file "docs/a.txt" renamed with "b" becomes "b.txt" and so "docs/b.txt"; folders
            // keep the name unchanged.
            UrlLikePath newRelativePath = (UrlLikePath)RelativePath.Parent().Combine(newName);
            AssertFileOrFolderDoesNotAlreadyExist(newRelativePath);
            RenameFileOrFolder(newName);
            EditPathCallback();
            // The absolute new path is returned, while the collision check above uses the relative
            // one.
            return OnlineFileStorage.Path.Combine(newRelativePath);
        }

        protected abstract string GetNewFileOrFolderName(string newNodeName);

        public void MoveNode(string newPathAsString)
        {
            UrlLikePath newPath = new UrlLikePath(newPathAsString);
            // The new absolute path is made relative to the storage root, so collisions are
            // checked in the same form as RelativePath.
            UrlLikePath newRelativePath = (UrlLikePath)newPath.RelativePathFrom(OnlineFileStorage.Path);
            AssertFileOrFolderDoesNotAlreadyExist(newRelativePath);
            MoveTo(newPathAsString);
            EditPathCallback();
        }

        private void AssertFileOrFolderDoesNotAlreadyExist(UrlLikePath newRelativePath)
        {
            if (FileOrFolderAlreadyExists(newRelativePath))
            {
                PathHelper.ThrowExistingItemException(newRelativePath);
            }
        }

        private bool FileOrFolderAlreadyExists(UrlLikePath newRelativePath)
        {
            // A target equal to the current path is not a collision, so renaming to the same name
            // goes ahead. Otherwise any existing file or folder at the target counts.
            return !newRelativePath.Equals(RelativePath)
                   && (OnlineFileStorage.GetFileOrNothing(newRelativePath) != null
                       || OnlineFileStorage.GetFolderOrNothing(newRelativePath) != null);
        }

        #endregion

        public abstract void Delete();
        protected abstract void MoveTo(string newPath);
        protected abstract void RenameFileOrFolder(string newName);
    }
}
