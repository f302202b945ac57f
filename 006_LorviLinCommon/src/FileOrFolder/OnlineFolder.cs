/*
 * Implements IFolder for a folder in online storage. The folder wrapper is looked up on first use
 * and cached. Enumerations filter its children with a wildcard pattern turned into a regex. Each
 * child is built with the same storage and edit callback. Access checks go to the storage as a
 * whole rather than to this folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using LorviLin.Common.Helpers;
using LorviLin.Common.OnlineFileStorage;

namespace LorviLin.Common.FileOrFolder
{
    public class OnlineFolder : OnlineFileOrFolder, IFolder
    {
        private readonly Lazy<IOnlineFolderWrapper> _lazyFolder;

        private IOnlineFolderWrapper Folder => _lazyFolder.Value;

        public OnlineFolder(IOnlineFileStorageWrapper onlineFileStorage, UrlLikePath relativePath, Action editCallback) :
            base(onlineFileStorage, relativePath, editCallback)
        {
            // This constructor takes a path already relative to the storage root.
            _lazyFolder = new Lazy<IOnlineFolderWrapper>(() => OnlineFileStorage.GetFolderOrNothing(relativePath));
        }

        /// <summary>
        /// This constructor takes an absolute path, derives the relative path from the storage root
        /// and uses a no-op callback.
        /// </summary>
        public OnlineFolder(IOnlineFileStorageWrapper onlineFileStorage, UrlLikePath absolutePath) :
            base(onlineFileStorage, (UrlLikePath)absolutePath.RelativePathFrom(onlineFileStorage.Path), () => { })
        {
            _lazyFolder = new Lazy<IOnlineFolderWrapper>(() => OnlineFileStorage.GetFolderOrNothing(RelativePath));
        }
        public override DateTime ModificationDate => Folder.ModificationDate;
        public override DateTime CreationDate => Folder.CreationDate;
        /// <summary>
        /// Exists only checks the lookup result; other members assume a non-null folder.
        /// </summary>
        public override bool Exists => Folder != null;

        public override void Delete()
        {
            Folder.Delete();
        }

        public bool HasReadAccess()
        {
            return OnlineFileStorage.AreFilesAccessible();
        }

        public bool HasWriteAccess()
        {
            return HasReadAccess() && !OnlineFileStorage.IsReadOnly();
        }

        public void DeleteContent()
        {
            Folder.DeleteContent();
        }

        public IEnumerable<IFile> EnumerateFiles(string searchPattern)
        {
            // All direct files are fetched and then filtered locally by name.
            IEnumerable<IOnlineFileWrapper> foundFiles = Folder.Files();
            Regex pattern = PatternToRegex(searchPattern);
            return from file in foundFiles where pattern.IsMatch(file.Name) select BuildFile(file);
        }

        public IEnumerable<IFile> SearchFiles(string searchPattern)
        {
            // Leading ?, . and * are removed before the pattern is passed to the storage search,
            // e.g. "*.txt" becomes "txt".
            string patternToUse = searchPattern.TrimStart('?', '.', '*');
            return from file in Folder.GetFilesRecursively(patternToUse) select BuildFile(file);
        }

        public IEnumerable<IFolder> EnumerateFolders(string searchPattern)
        {
            Regex pattern = PatternToRegex(searchPattern);
            return from folder in Folder.Folders()
                   where pattern.IsMatch(folder.Path.FileOrFolderName)
                   select BuildFolder(folder);
        }

        private static Regex PatternToRegex(string searchPattern)
        {
            // * becomes .* and ? becomes a single character, but the regex is not anchored. For
            // example "a*.txt" gives a.*\.txt, which also matches "data.txt.bak".
            return new Regex(Regex.Escape(searchPattern).Replace("\\*", ".*").Replace("\\?", "."));
        }

		protected override void MoveTo(string newPath)
        {
            Folder.Move(newPath);
        }

        protected override string GetNewFileOrFolderName(string newNodeName)
        {
            // Folder names are used as given, with no extension added, unlike OnlineFile.
            return newNodeName;
        }

        protected override void RenameFileOrFolder(string newName)
        {
            Folder.Rename(newName);
        }

        private OnlineFile BuildFile(IOnlineFileWrapper file)
        {
            // The path is taken relative to this folder, so files found recursively keep their
            // subfolders: "sub/x.txt" under "docs" becomes "docs/sub/x.txt".
            string relativePathFromCurrentFolder = file.RelativePathFrom(Folder).PathAsString;
            UrlLikePath newRelativePath = (UrlLikePath)RelativePath.Combine(relativePathFromCurrentFolder);
            return new OnlineFile(OnlineFileStorage, newRelativePath, EditPathCallback);
        }

        private OnlineFolder BuildFolder(IOnlineFolderWrapper folder)
        {
            // Only the last segment of the child's path is used, and it is placed directly under
            // this folder's relative path.
            string relativePathFromCurrentFolder = folder.Path.FileOrFolderName;
            UrlLikePath newRelativePath = (UrlLikePath)RelativePath.Combine(relativePathFromCurrentFolder);
            return new OnlineFolder(OnlineFileStorage, newRelativePath, EditPathCallback);
        }
    }
}
