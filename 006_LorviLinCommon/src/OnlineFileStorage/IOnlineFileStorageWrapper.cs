using System;
using System.Collections.Generic;
using System.IO;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.OnlineFileStorage
{
    /// <summary>
    /// An online store of files and folders (a SharePoint document library, an Azure blob container),
    /// reached by paths relative to its root.
    /// </summary>
    public interface IOnlineFileStorageWrapper
    {
        StructuredPath Path { get; }
        string GetUserName { get; }
        IEnumerable<IOnlineFolderWrapper> FoldersAtAllLevels();
        IEnumerable<IOnlineFileWrapper> FilesAtAllLevelsByName(string name);
        IEnumerable<IOnlineFileWrapper> FilesAtAllLevelsByExtensions(IEnumerable<string> extensions);
        bool AreFilesAccessible();
        IOnlineFileWrapper GetFileOrNothing(UrlLikePath relativePath);
        IOnlineFolderWrapper GetFolderOrNothing(UrlLikePath relativePath);
        bool HasChangedSince(DateTime dateTimeUtc);
        bool Exists();
        DateTime GetLastModificationDateUtc();
        bool IsReadOnly();
        IOnlineFileWrapper UploadFile(string fullName, Stream stream);
        void UploadFile(UrlLikePath relativePath, Stream stream);
        void DeleteFileIfExists(UrlLikePath relativePath);
        void RenameFileIfExists(UrlLikePath relativePath, string newName);
        void AddFolder(string name, UrlLikePath relativePath);
        void DeleteFolder(UrlLikePath relativePath);
    }
}
