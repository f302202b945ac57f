/*
 * Base for blob container access: it holds the storage account and container names and a container
 * reference created by Connect. The account endpoint comes from the storage name, and the
 * container is looked up by library name. Operations that need the service call AssertIsConnected
 * first and throw BlobStorageException if Connect was never called. Listing returns every blob at
 * every level, fetched in pages of up to 500.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common.Config;
using System.IO;
using Microsoft.WindowsAzure.Storage;
using Microsoft.WindowsAzure.Storage.Auth;
using Microsoft.WindowsAzure.Storage.Blob;

namespace LorviLin.Common.AzureBlobStorage
{
    public abstract class BlobContainerWrapperBase
    {
        private const int MaxResultsInOneList = 500;

        protected string StorageName { get; }
        protected string DistantLibraryName { get; }
        protected CloudBlobContainer CloudBlobContainer { get; private set; }

        /// <summary>
        /// Public endpoint of the container: the storage account's address and the library name as
        /// the path.
        /// </summary>
        public string ContainerPath => EndPoints.BlobStorageAddress(StorageName) + "/" + DistantLibraryName;

        /// <summary>
        /// Connected only means a container reference was built; it does not show that the service
        /// was reached.
        /// </summary>
        protected bool IsConnected => CloudBlobContainer != null;

        protected BlobContainerWrapperBase(string storageName, string distantLibraryName)
        {
            DistantLibraryName = distantLibraryName;
            StorageName = storageName;
        }

        protected void Connect(StorageCredentials credentials)
        {
            // Only the blob endpoint is supplied; the queue, table and file endpoints are null.
            var account = new CloudStorageAccount(credentials, new Uri(EndPoints.BlobStorageAddress(StorageName)), null, null, null);
            var blobClient = account.CreateCloudBlobClient();
            CloudBlobContainer = blobClient.GetContainerReference(DistantLibraryName);
        }

        protected void AssertIsConnected()
        {
            if (!IsConnected)
            {
                throw new BlobStorageException("Not connected to blob storage");
            }
        }

        /// <summary>
        /// This is an iterator, so the connection check runs at the first MoveNext, not when the
        /// method is called. The flat listing returns nested blobs directly, without directory
        /// entries.
        /// </summary>
        protected IEnumerable<IListBlobItem> GetAllItems()
        {
            AssertIsConnected();

            BlobContinuationToken continuationToken = null;
            do
            {
                var blobResultSegment = CloudBlobContainer.ListBlobsSegmented(null, true, BlobListingDetails.None, MaxResultsInOneList, continuationToken, null, null);
                continuationToken = blobResultSegment.ContinuationToken;
                foreach (var result in blobResultSegment.Results)
                {
                    yield return result;
                }
            } while (continuationToken != null);
        }

        public void UploadFromStream(Stream stream, string relativePath)
        {
            AssertIsConnected();
            // The block blob is uploaded from the stream's current position, and it replaces any
            // existing blob at that path.
            var blobToUpload = CloudBlobContainer.GetBlockBlobReference(relativePath);
            blobToUpload.UploadFromStream(stream);
        }
    }
}
