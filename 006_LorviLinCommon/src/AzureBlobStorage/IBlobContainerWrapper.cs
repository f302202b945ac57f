/*
 * Wraps one Azure blob container: listing its folders and files, looking up a file or folder by
 * relative path, reading its last-modified time, and connecting with a SAS token.
 */
using Microsoft.WindowsAzure.Storage.Blob;
using System;
using System.Collections.Generic;

namespace LorviLin.Common.AzureBlobStorage
{
    public interface IBlobContainerWrapper
    {
        string ContainerPath { get; }
        IEnumerable<CloudBlobDirectory> ListFolders();
        IEnumerable<CloudBlob> ListFiles();
        CloudBlob GetFileOrNothing(string relativePath);
        CloudBlobDirectory GetFolderOrNothing(string relativePath);
        DateTime GetLastModifiedDateTime();
        void ConnectUsingSasToken(string sasToken);
    }
}
