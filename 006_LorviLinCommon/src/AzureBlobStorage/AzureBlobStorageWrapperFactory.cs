/*
 * Builds a read-only blob storage wrapper from a storage path. The path is parsed into storage
 * account and library names, a SAS token is read from a JSON file in the install folder, and the
 * container is connected with it. Token problems are logged, not thrown, so the returned wrapper
 * may be unconnected. Its operations then fail on their connection check.
 */
using System;
using System.IO;
using LorviLin.Common.Config;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.Common.Serialization;
using Newtonsoft.Json;
using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;

namespace LorviLin.Common.AzureBlobStorage
{
    public static class AzureBlobStorageWrapperFactory
    {

        private const string Filename = "azure-blob-storage-sas-token.json";

        /// <summary>
        /// The path is recomputed on each access from the current install folder.
        /// </summary>
        private static string TokenFilePath => PathHelper.Combine(FileSystem.InstallFolder, Filename);

        public static AzureBlobStorageWrapper BuildAzureBlobStorageWrapper(StructuredPath path)
        {
            var blobContainer = BuildBlobContainerWrapper(path.PathAsString);
            ConnectUsingSasToken(blobContainer, GetFileContent(TokenFilePath));
            return new AzureBlobStorageWrapper(blobContainer);
        }

        internal static BlobContainerWrapper BuildBlobContainerWrapper(string path)
        {
            var librarPath = new AzureBlobStorageUrlParser(path);
            return new BlobContainerWrapper(librarPath.GetStorageName(), librarPath.GetLibraryName());
        }

        internal static void ConnectUsingSasToken(IBlobContainerWrapper blobContainer, string json)
        {
            // A null or empty payload means the file was missing or unreadable, which
            // GetFileContent already logged, so no connection is attempted.
            if (string.IsNullOrEmpty(json))
            {
                return;
            }

            try
            {
                var token = GetSasTokenFromJson(json);
                blobContainer.ConnectUsingSasToken(token);
            }
            catch (MessageException e)
            {
                Log.Error("[Azure blob storage] " + e.Message);
            }
            catch (Exception e)
            {
                Log.Error("[Azure blob storage] Error reading SAS token from " + TokenFilePath, e);
            }
        }

        private static string GetSasTokenFromJson(string json)
        {
            // The version check runs before deserialization and may throw. A JSON payload of
            // "null" gives a null DTO and so a null token.
            JsonVersionningHelper.AssertJsonVersionIsCompatible(json);
            return JsonConvert.DeserializeObject<AzureBlobStorageSasTokenDTO>(json)?.SasToken;
        }

        /// <summary>
        /// Returns null and logs when the file is absent, including when it vanishes between the
        /// check and the read. Other read errors, such as access denied, propagate to the caller.
        /// </summary>
        private static string GetFileContent(string path)
        {
            if (File.Exists(path))
            {
                try
                {
                    return File.ReadAllText(path);
                }
                catch (FileNotFoundException)
                {
                    // the file could have been deleted between the Exists check and now
                }
            }
            Log.Error("[Azure blob storage] Missing SAS token file " + path);
            return null;
        }
    }
}
