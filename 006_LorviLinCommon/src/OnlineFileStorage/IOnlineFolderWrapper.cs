using System;
using System.Collections.Generic;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.OnlineFileStorage
{
    public interface IOnlineFolderWrapper
    {
        UrlLikePath Path { get; }
        DateTime CreationDate { get; }
        DateTime ModificationDate { get; }
        void Delete();
        void DeleteContent();
        bool IsReadOnly();
        bool Exists();
        void Rename(string newName);
        void Move(string newPath);
        IEnumerable<IOnlineFileWrapper> Files();
        IEnumerable<IOnlineFolderWrapper> Folders();
        IEnumerable<IOnlineFileWrapper> GetFilesRecursively(string extension);
    }
}
