/*
 * Exposes one Azure blob through the online-file interface. Reads open the blob's stream on each
 * call, while delete, rename and move throw NotSupportedException.
 */
using System;
using System.IO;
using Microsoft.WindowsAzure.Storage;
using Microsoft.WindowsAzure.Storage.Blob;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.OnlineFileStorage;

namespace LorviLin.Common.AzureBlobStorage
{
    public class AzureBlobFileWrapper : IOnlineFileWrapper
    {
        private readonly CloudBlob _blob;

        public AzureBlobFileWrapper(CloudBlob blob)
        {
            _blob = blob;
        }

        /// <summary>
        /// The name is the last segment of the blob's absolute URI.
        /// </summary>
        public string Name => Path.ToStructuredPath().FileOrFolderName;
        public int Size => (int)_blob.Properties.Length;
        /// <summary>
        /// Null timestamps fall back to `default(DateTime)`. The offset is first converted to UTC,
        /// then its DateTime part is taken.
        /// </summary>
        public DateTime ModificationDate => _blob.Properties.LastModified?.ToUniversalTime().DateTime ?? default(DateTime);
        public DateTime CreationDate => _blob.Properties.Created?.ToUniversalTime().DateTime ?? default(DateTime);

        public string Path => _blob.Uri.AbsoluteUri;

        /// <summary>
        /// This writes only to the blob's in-memory metadata collection; no service call is made
        /// here.
        /// </summary>
        public void TrySetValue(string fieldName, string value)
        {
            _blob.Metadata[fieldName] = value;
        }

        public string TryGetValue(string fieldName)
        {
            // A missing key yields null rather than an exception.
            return _blob.Metadata.TryGetValue(fieldName, out var value) ? value : null;
        }

        public void Delete()
        {
            throw new NotSupportedException();
        }

        public void DownloadTo(string destination)
        {
            using (var reader = _blob.OpenRead())
            {
                // FileMode.Create overwrites any existing file at the destination.
                using (var destinationFile = new FileStream(destination, FileMode.Create))
                {
                    reader.CopyTo(destinationFile);
                }
            }
        }

        public string GetFileContent()
        {
            using (var reader = _blob.OpenRead())
            {
                using (var sr = new StreamReader(reader))
                {
                    return sr.ReadToEnd();
                }
            }
        }

        public byte[] GetFileBinaryContent()
        {
            return GetFileContentAsMemoryStream().ToArray();
        }

        public Stream GetFileContentAsStream()
        {
            return GetFileContentAsMemoryStream();
        }

        /// <summary>
        /// The whole blob is buffered in memory and rewound to position 0 so callers read from the
        /// start. The blob stream is disposed, but the returned MemoryStream belongs to the caller.
        /// </summary>
        private MemoryStream GetFileContentAsMemoryStream()
        {
            using (var source = _blob.OpenRead())
            {
                var ms = new MemoryStream();
                source.CopyTo(ms);
                ms.Position = 0;
                return ms;
            }
        }

        public void Rename(string newName)
        {
            throw new NotSupportedException();
        }

        public void Move(string newPath)
        {
            throw new NotSupportedException();
        }

        public UrlLikePath RelativePathFrom(IOnlineFolderWrapper folder)
        {
            // The folder is cast to AzureBlobFolderWrapper, so any other folder implementation
            // causes an InvalidCastException.
            return (UrlLikePath)Path.ToStructuredPath().RelativePathFrom(((AzureBlobFolderWrapper)folder).Path);
        }
    }
}
