/*
 * Gives access to one blob container through the connection state held in the base class. It lists
 * the container's folders and files, hands out references by relative path, and reports when the
 * library last changed using a marker blob. ConnectUsingSasToken is meant to run first. A
 * connection failure is only logged, not rethrown, so callers learn of it from later calls. The
 * marker blob is hidden from file listings and read only for its modification time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Logging;
using Microsoft.WindowsAzure.Storage.Auth;
using Microsoft.WindowsAzure.Storage.Blob;

namespace LorviLin.Common.AzureBlobStorage
{
    public class BlobContainerWrapper : BlobContainerWrapperBase, IBlobContainerWrapper
    {
        /// <summary>
        /// The blob with this exact name acts as the change marker. Its LastModified stands for the
        /// whole library's last change.
        /// </summary>
        private const string LorviLinChangeIndicatorFileName = "LorviLin Library (DO NOT DELETE)";

        public BlobContainerWrapper(string storageName, string distantLibraryName) : base(storageName, distantLibraryName)
        {
        }

        public void ConnectUsingSasToken(string sasToken)
        {
            try
            {
                // Any exception from building the credentials or connecting is swallowed below.
                Connect(new StorageCredentials(sasToken));
            }
            catch (Exception e)
            {
                Log.Error("[Azure Blob Storage] Could not connect to " + ContainerPath + " using SAS token", e);
            }
        }

        public CloudBlob GetFileOrNothing(string relativePath)
        {
            AssertIsConnected();
            // GetBlobReference builds a local reference without a service call. The result is
            // non-null even when no blob exists at that path, so callers must check existence
            // themselves.
            return CloudBlobContainer.GetBlobReference(relativePath);
        }

        public CloudBlobDirectory GetFolderOrNothing(string relativePath)
        {
            AssertIsConnected();
            return CloudBlobContainer.GetDirectoryReference(relativePath);
        }

        public IEnumerable<CloudBlobDirectory> ListFolders()
        {
            return GetAllItems().OfType<CloudBlobDirectory>();
        }

        public IEnumerable<CloudBlob> ListFiles()
        {
            // Removes the marker so callers see only library content. The match is an exact,
            // case-sensitive comparison on the blob name.
            return GetAllItems().OfType<CloudBlob>().Where(b => b.Name != LorviLinChangeIndicatorFileName);
        }

        public DateTime GetLastModifiedDateTime()
        {
            AssertIsConnected();
            // A missing or unreadable marker becomes DateTime.MinValue, which sorts before any
            // real change time.
            return GetChangeIndicatorLastModifiedDate() ?? DateTime.MinValue;
        }

        private DateTime? GetChangeIndicatorLastModifiedDate()
        {
            try
            {
                var changeIndicator = CloudBlobContainer.GetBlobReference(LorviLinChangeIndicatorFileName);

                if (changeIndicator.Exists())
                {
                    // LastModified is a nullable DateTimeOffset. `.DateTime` drops the offset, and
                    // a null value yields null, which the caller maps to MinValue.
                    return changeIndicator.Properties.LastModified?.DateTime;
                }
                Log.Error("Could not find change indicator: `" + ContainerPath + "/" + LorviLinChangeIndicatorFileName + "`");
                return null;
            }
            catch (Exception e)
            {
                // A failure from Exists() or the property read is logged and treated like a
                // missing marker.
                Log.Error("Could not find change indicator: `" + ContainerPath + "/" + LorviLinChangeIndicatorFileName + "`", e);
                return null;
            }
        }
    }
}
