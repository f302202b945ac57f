using System.IO;

namespace LorviLin.Common.FileOrFolder
{
    public interface IFile : IFileOrFolder
    {
        double Size { get; }
        void CopyTo(string destination);
        Stream GetFileContent();
    }
}
