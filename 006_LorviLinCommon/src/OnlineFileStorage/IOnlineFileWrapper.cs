using System;
using System.IO;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.OnlineFileStorage
{
    public interface IOnlineFileWrapper
    {
        string Name { get; }
        int Size { get; }
        DateTime ModificationDate { get; }
        DateTime CreationDate { get; }
        string Path { get; }
        void TrySetValue(string fieldName, string value);
        string TryGetValue(string fieldName);
        void Delete();
        void DownloadTo(string destination);
        string GetFileContent();
        byte[] GetFileBinaryContent();
        Stream GetFileContentAsStream();
        void Rename(string newName);
        void Move(string newPath);
        UrlLikePath RelativePathFrom(IOnlineFolderWrapper folder);
    }
}
