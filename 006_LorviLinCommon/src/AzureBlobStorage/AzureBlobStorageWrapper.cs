/*
 * Adapts a blob container wrapper to the online file storage interface as a read-only store.
 * Listing and lookup calls go to the container, and each result is wrapped in a blob file or
 * folder wrapper. Accessibility and change checks both rest on the container's last-modified date.
 * Every upload, delete, rename and folder operation throws NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.OnlineFileStorage;

namespace LorviLin.Common.AzureBlobStorage
{
    public class AzureBlobStorageWrapper : IOnlineFileStorageWrapper
    {
        private readonly IBlobContainerWrapper _blobContainer;

        public StructuredPath Path => _blobContainer.ContainerPath.ToStructuredPath();

        /// <summary>
        /// No user name is associated with blob access, so this is always null.
        /// </summary>
        public string GetUserName => null;

        public AzureBlobStorageWrapper(IBlobContainerWrapper blobContainer)
        {
            _blobContainer = blobContainer;
        }

        public IEnumerable<IOnlineFolderWrapper> FoldersAtAllLevels()
        {
            return _blobContainer.ListFolders().Select(f => new AzureBlobFolderWrapper(f));
        }

        public IEnumerable<IOnlineFileWrapper> FilesAtAllLevelsByName(string name)
        {
            // A slash is prepended so that only whole final segments match. For example, "a.txt"
            // matches "dir/a.txt" but not "dir/xa.txt".
            var nameMaching = "/" + name;
            return _blobContainer.ListFiles().Where(f => f.Name.EndsWith(nameMaching)).Select(f => new AzureBlobFileWrapper(f));
        }

        public IEnumerable<IOnlineFileWrapper> FilesAtAllLevelsByExtensions(IEnumerable<string> extensions)
        {
            return _blobContainer.ListFiles().Where(BlobNameMatches(extensions)).Select(f => new AzureBlobFileWrapper(f));
        }

        private static Func<Microsoft.WindowsAzure.Storage.Blob.CloudBlob, bool> BlobNameMatches(IEnumerable<string> extensions)
        {
            var extensionsHashSet = new HashSet<string>(extensions);
            // Extensions are matched as raw suffixes with no dot added. So "txt" also matches a
            // name like "notatxt", while ".txt" does not. The HashSet drops duplicate extensions.
            return blob => extensionsHashSet.Any(e => blob.Name.EndsWith(e));
        }

        public bool AreFilesAccessible()
        {
            try
            {
                // Any exception while reading the container date, of any type, counts as not
                // accessible. Exists relies on this same check.
                GetLastModificationDateUtc();
                return true;
            }
            catch
            {
                return false;
            }
        }

        public IOnlineFileWrapper GetFileOrNothing(UrlLikePath relativePath)
        {
            // The relative path is passed to the container as a plain string, and its result is
            // wrapped as it is.
            return new AzureBlobFileWrapper(_blobContainer.GetFileOrNothing(relativePath.PathAsString));
        }

        public IOnlineFolderWrapper GetFolderOrNothing(UrlLikePath relativePath)
        {
            return new AzureBlobFolderWrapper(_blobContainer.GetFolderOrNothing(relativePath.PathAsString));
        }

        public bool HasChangedSince(DateTime dateTimeUtc)
        {
            // The comparison is strict: a date equal to `dateTimeUtc` counts as unchanged.
            return GetLastModificationDateUtc() > dateTimeUtc;
        }

        public bool Exists()
        {
            return AreFilesAccessible();
        }

        public DateTime GetLastModificationDateUtc()
        {
            return _blobContainer.GetLastModifiedDateTime();
        }

        public bool IsReadOnly()
        {
            return true;
        }

        public IOnlineFileWrapper UploadFile(string fullName, Stream stream)
        {
            throw new NotSupportedException();
        }

        public void UploadFile(UrlLikePath relativePath, Stream stream)
        {
            throw new NotSupportedException();
        }

        public void DeleteFileIfExists(UrlLikePath relativePath)
        {
            throw new NotSupportedException();
        }

        public void RenameFileIfExists(UrlLikePath relativePath, string newName)
        {
            throw new NotSupportedException();
        }

        public void AddFolder(string name, UrlLikePath relativePath)
        {
            throw new NotSupportedException();
        }

        public void DeleteFolder(UrlLikePath relativePath)
        {
            throw new NotSupportedException();
        }
    }
}
