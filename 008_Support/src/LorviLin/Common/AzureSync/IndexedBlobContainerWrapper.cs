/*
 * Wraps an Azure blob container that keeps a JSON index blob listing each stored file's relative
 * path and last-modified time. Readers download that index from the container URL instead of
 * listing the container. When the download fails and the wrapper is connected with a key, the
 * index is rebuilt by enumerating the container and uploading the result. Rebuilding the index and
 * deleting blobs both depend on the connected state.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using Microsoft.WindowsAzure.Storage;
using Microsoft.WindowsAzure.Storage.Auth;
using Microsoft.WindowsAzure.Storage.Blob;
using Newtonsoft.Json;
using LorviLin.Common.AzureBlobStorage;
using LorviLin.Common.AzureSync.Comparison;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.AzureSync
{
    public class IndexedBlobContainerWrapper : BlobContainerWrapperBase, IIndexedBlobContainerWrapper
    {
        /// <summary>
        /// The index blob sits at the container root under this name. It is left out of both the
        /// parsed listing and the downloaded index, so it never lists itself.
        /// </summary>
        private const string DistantIndexFileName = "IndexBlob.json";

        public IndexedBlobContainerWrapper(string storageName, string distantLibraryName) : base(storageName,
            distantLibraryName)
        {
        }

        public bool Connect(string key)
        {
            // Any exception is turned into a false result, so callers must check the return value
            // rather than expect a throw.
            try
            {
                base.Connect(new StorageCredentials(StorageName, key));
                return true;
            }
            catch (Exception e)
            {
                Console.WriteLine("[Azure Blob Storage] Could not connect to " + ContainerPath +
                                  " using key (" +
                                  e.Message + ")");
                return false;
            }
        }

        public List<LibraryStorageUnit> GetDistantLibraryFromIndex()
        {
            Console.WriteLine("Getting distant Library - " + StorageName + " " + DistantLibraryName);

            try
            {
                var url = PathHelper.Combine(ContainerPath,
                    DistantIndexFileName);

                var wc = new WebDownloading();
                var arr = wc.DownloadData(url);
                // The bytes are decoded as UTF-8, the same encoding UploadIndexToBlob writes.
                var lc = JsonConvert.DeserializeObject<List<LibraryStorageUnit>>(System.Text.Encoding.UTF8.GetString(arr));

                // If the index has no entry for itself, Find returns null and Remove just returns
                // false, leaving the list unchanged.
                lc.Remove(lc.Find(unit => unit.RelativePath == DistantIndexFileName));
                return lc;
            }
            catch (WebException)
            {
                // A rebuild happens only when connected. Either way the method waits for Enter and
                // then rethrows, so the caller must restart to read the new index.
                if (IsConnected)
                {
                    GenerateDistantIndex();
                    Console.WriteLine("Index on storage has been created, please restart.");
                }
                else
                {
                    Console.WriteLine("Can't find index on Storage, please restart as Admin");
                }
                Console.ReadLine();
                throw;
            }
        }

        public void GenerateDistantIndex()
        {
            // Returns silently without a connection.
            if (!IsConnected) return;
            Console.WriteLine("Admin - Generate Distant Index");

            try
            {
                var jsonLibrary =
                    JsonConvert.SerializeObject(GetDistantLibraryByParsingContainer(), Formatting.Indented);
                UploadIndexToBlob(jsonLibrary);
            }
            catch (StorageException e)
            {
                Console.WriteLine("Error returned from the service: {0}", e.Message);
            }
        }

        public void DeleteIfExists(string relativePath)
        {
            AssertIsConnected();
            Console.WriteLine("DeleteDistant - Deleting Blob " + relativePath);

            var fileBlob = CloudBlobContainer.GetBlockBlobReference(relativePath);
            fileBlob.DeleteIfExists();
        }

        private List<LibraryStorageUnit> GetDistantLibraryByParsingContainer()
        {
            // OfType drops directory entries. A blob with no LastModified value gets the default
            // DateTimeOffset.
            return GetAllItems().OfType<CloudBlob>()
                .Where(b => b.Name != DistantIndexFileName)
                .Select(f => new LibraryStorageUnit(f.Name, f.Properties.LastModified.GetValueOrDefault()))
                .ToList();
        }

        private void UploadIndexToBlob(string jsonLibrary)
        {
            using (var stream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(jsonLibrary)))
            {
                var blob = CloudBlobContainer.GetBlockBlobReference(DistantIndexFileName);
                // Uploading a block blob replaces any existing index with the same name.
                blob.UploadFromStream(stream);
            }
        }

        /// <summary>
        /// Exposes the base class upload through the interface without changing its behaviour.
        /// </summary>
        void IIndexedBlobContainerWrapper.UploadFromStream(Stream stream, string relativePath)
        {
            base.UploadFromStream(stream, relativePath);
        }
    }
}
