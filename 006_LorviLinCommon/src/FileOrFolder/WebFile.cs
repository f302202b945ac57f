/*
 * Wraps a file address given as a URL so it can be passed where an `IFile` is expected. Only
 * `FullName` carries data. Every other property and method throws `NotSupportedException`,
 * including `Name`, the dates, `Exists`, `Size`, copying, renaming and reading content, so callers
 * may read the address and nothing more.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using Newtonsoft.Json;
using LorviLin.Common.Attributes;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;

namespace LorviLin.Common.FileOrFolder
{
    public class WebFile : IFile
    {
        public WebFile(string fileUrl)
        {
            // The URL is stored exactly as given, with no parsing or validation.
            FullName = fileUrl;
        }

        public string FullName { get; }

        public string Name => throw new NotSupportedException();

        public DateTime ModificationDate => throw new NotSupportedException();

        public DateTime CreationDate => throw new NotSupportedException();

        public bool Exists => throw new NotSupportedException();

        public string LastEditor => throw new NotSupportedException();

        public IFolder Parent => throw new NotSupportedException();

        public void Delete() => throw new NotSupportedException();

        public StructuredPath RenameNode(string newNodeName) => throw new NotSupportedException();

        public void MoveNode(string newPathAsString) => throw new NotSupportedException();

        /// <summary>
        /// Size of the file in bytes
        /// </summary>
        public double Size
        {
            get => throw new NotSupportedException();
        }

        public void CopyTo(string destination) => throw new NotSupportedException();

        public Stream GetFileContent() => throw new NotSupportedException();
    }
}
