/*
 * Presents an Azure blob directory as a read-only online folder. It lists the files and subfolders
 * directly under it, and every mutating member throws NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.WindowsAzure.Storage.Blob;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.OnlineFileStorage;

namespace LorviLin.Common.AzureBlobStorage
{
    public class AzureBlobFolderWrapper : IOnlineFolderWrapper
    {
        private readonly CloudBlobDirectory _directory;

        public UrlLikePath Path => _directory.Uri.ToUrlLikePath();
        /// <summary>
        /// Blob directories carry no dates, so both report `default(DateTime)`.
        /// </summary>
        public DateTime CreationDate => default(DateTime);
        public DateTime ModificationDate => default(DateTime);

        public AzureBlobFolderWrapper(CloudBlobDirectory directory)
        {
            _directory = directory;
        }

        public void Delete()
        {
            throw new NotSupportedException();
        }

        public void DeleteContent()
        {
            throw new NotSupportedException();
        }

        public bool IsReadOnly()
        {
            return true;
        }

        public bool Exists()
        {
            throw new NotSupportedException();
        }

        public void Rename(string newName)
        {
            throw new NotSupportedException();
        }

        public void Move(string newPath)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// The listing is paged: each segment's continuation token requests the next, until the
        /// token comes back null. Only blob items are yielded, and directory prefixes are skipped.
        /// Enumeration is lazy, so requests happen as the caller iterates.
        /// </summary>
        public IEnumerable<IOnlineFileWrapper> Files()
        {
            BlobContinuationToken continuationToken = null;
            do
            {
                var blobResultSegment = _directory.ListBlobsSegmented(continuationToken);
                continuationToken = blobResultSegment.ContinuationToken;
                foreach (CloudBlob blob in blobResultSegment.Results.OfType<CloudBlob>())
                {
                    yield return new AzureBlobFileWrapper(blob);
                }
            } while (continuationToken != null);
        }

        public IEnumerable<IOnlineFolderWrapper> Folders()
        {
            // Unlike Files, this uses the non-segmented listing and keeps only directory entries.
            var results = _directory.ListBlobs();
            foreach (var cloudBlobDirectory in results.OfType<CloudBlobDirectory>())
            {
                yield return new AzureBlobFolderWrapper(cloudBlobDirectory);
            }
        }
        public IEnumerable<IOnlineFileWrapper> GetFilesRecursively(string extension)
        {
            // Leading dots are trimmed, so "txt" and ".txt" both match names ending in ".txt". The
            // comparison is case-sensitive.
            return Files().Where(f => f.Name.EndsWith("." + extension.TrimStart('.')));
        }
    }
}
