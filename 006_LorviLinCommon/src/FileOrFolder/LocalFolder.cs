/*
 * Implements IFolder for a local directory. A fresh DirectoryInfo is built from Path on each
 * access, so properties always reflect the current disk state. Deletion uses the FileDeleter-style
 * safer extensions, enumerations wrap each entry in a new LocalFile or LocalFolder, and moves call
 * Win32 MoveFile.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.FileOrFolder
{
    public class LocalFolder : LocalFileOrFolder, IFolder
    {
        #region api
        [DllImport("kernel32", SetLastError = true)]
        static extern bool MoveFile(string lpExistingFileName, string lpNewFileName);
         #endregion

        /// <summary>
        /// Nothing is cached: each property read creates a new DirectoryInfo and so reads fresh
        /// values.
        /// </summary>
        private DirectoryInfo Folder => new DirectoryInfo(Path);

        public LocalFolder(string path) : base(path)
        {
        }

        public override string Name => Folder.Name;
        public override string FullName => Folder.FullName;
        public override DateTime ModificationDate => Folder.LastWriteTimeUtc;
        public override DateTime CreationDate => Folder.CreationTimeUtc;
        public override bool Exists => Folder.Exists;
        public override string LastEditor => null;

        /// <summary>
        /// For a root folder Folder.Parent is null, so the parent is built with a null path.
        /// </summary>
        public override IFolder Parent => new LocalFolder(Folder.Parent?.FullName);

        public override void Delete()
        {
            Folder.SaferDeleteFolderAndContent();
        }

        public bool HasReadAccess()
        {
            try
            {
                // Read access is judged by whether listing the files throws anything; any
                // exception counts as no access.
                Folder.GetFiles();
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool HasWriteAccess()
        {
            // Write access requires both a successful listing and a folder that the IsReadOnly
            // extension does not report as read-only.
            return HasReadAccess() && !Folder.IsReadOnly();
        }

        public void DeleteContent()
        {
            Folder.SaferDeleteContent();
        }

        public IEnumerable<IFile> EnumerateFiles(string searchPattern)
        {
            // Only the top level is enumerated, and lazily, so listing errors surface while
            // iterating.
            return from fileInfo in Folder.EnumerateFiles(searchPattern) select BuildFile(fileInfo);
        }

        public IEnumerable<IFile> SearchFiles(string searchPattern)
        {
            return from fileInfo in Folder.EnumerateFiles(searchPattern, SearchOption.AllDirectories) select BuildFile(fileInfo);
        }

        public IEnumerable<IFolder> EnumerateFolders(string searchPattern)
        {
            return from directoryInfo in Folder.EnumerateDirectories(searchPattern) select BuildFolder(directoryInfo);
        }

		protected override void MoveTo(string newPath)
        {
            MoveFile(Path, newPath);
        }

		public override void CopyTo(string destination)
        {
            Folder.CopyTo(new DirectoryInfo(destination));
        }

        protected override StructuredPath GetNewPath(string newNodeName)
        {
            DirectoryInfo parentInfo = Folder.Parent;
            // A root has no parent and gives null. Otherwise the new name becomes a sibling, e.g.
            // C:\data\old with "new" gives C:\data\new.
            return parentInfo == null ? null : parentInfo.FullName.ToStructuredPath().Combine(newNodeName);
        }

        private static LocalFile BuildFile(FileInfo fileInfo)
        {
            return new LocalFile(fileInfo.FullName);
        }

        private static LocalFolder BuildFolder(DirectoryInfo directoryInfo)
        {
            return new LocalFolder(directoryInfo.FullName);
        }
    }
}
