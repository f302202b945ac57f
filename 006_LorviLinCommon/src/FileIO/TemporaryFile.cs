/*
 * Wraps a temporary file made by FileSystem.CreateTempFileInfo with appendToFilename passed on,
 * exposes its full path, and removes it through SaferDelete on Dispose.
 */
namespace LorviLin.Common.FileIO
{
    using Config;
    using Extensions;
    using System;
    using System.IO;

    public class TemporaryFile : IDisposable
    {
        private FileInfo File { get; }
        public string Path => File.FullName;

        public TemporaryFile(string appendToFilename = "")
        {
            File = FileSystem.CreateTempFileInfo(appendToFilename, false);
        }

        public void Dispose()
        {
            File.SaferDelete();
        }
    }
}
