using System.Collections.Generic;

namespace LorviLin.Common.FileOrFolder
{
    public interface IFolder : IFileOrFolder
    {
        bool HasReadAccess();
        bool HasWriteAccess();
        void DeleteContent();
        IEnumerable<IFile> EnumerateFiles(string searchPattern);
        IEnumerable<IFile> SearchFiles(string searchPattern);
        IEnumerable<IFolder> EnumerateFolders(string searchPattern);
    }
}
