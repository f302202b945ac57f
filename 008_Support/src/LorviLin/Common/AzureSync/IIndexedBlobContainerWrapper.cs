using System.Collections.Generic;
using System.IO;
using LorviLin.Common.AzureSync.Comparison;

namespace LorviLin.Common.AzureSync
{
    /// <summary>
    /// A blob container holding a library, with the index of its files (IndexBlob.json).
    /// </summary>
    public interface IIndexedBlobContainerWrapper
    {
        string ContainerPath { get; }

        List<LibraryStorageUnit> GetDistantLibraryFromIndex();

        void GenerateDistantIndex();

        void DeleteIfExists(string relativePath);

        void UploadFromStream(Stream stream, string relativePath);
    }
}
