using System;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.FileOrFolder
{
    /// <summary>
    /// A file or folder, on disk or online.
    /// </summary>
    public interface IFileOrFolder
    {
        string Name { get; }
        string FullName { get; }
        DateTime ModificationDate { get; }
        DateTime CreationDate { get; }
        bool Exists { get; }
        string LastEditor { get; }
        IFolder Parent { get; }
        void Delete();
        StructuredPath RenameNode(string newNodeName);
        void MoveNode(string newPathAsString);
    }
}
