/*
 * Adds a file to an open zip archive as a new entry: the file is opened read-only with sharing
 * that lets other handles keep writing to or deleting it, the entry gets the file's last write
 * time, and the bytes are then copied into the entry.
 */
namespace LorviLin.Common.Extensions
{
    using System;
    using System.IO;
    using System.IO.Compression;

    public static class ZipArchiveExtensionsForManager
    {
        public static void CreateEntryFromOpenedFile(
            this ZipArchive destination, string sourceFileName, string entryName, CompressionLevel compressionLevel)
        {
            if (destination == null)
            {
                throw new ArgumentNullException(nameof(destination));
            }

            if (sourceFileName == null)
            {
                throw new ArgumentNullException(nameof(sourceFileName));
            }

            if (entryName == null)
            {
                throw new ArgumentNullException(nameof(entryName));
            }

            using FileStream fs = File.Open(sourceFileName,
                                            FileMode.Open,
                                            FileAccess.Read,
                                            FileShare.ReadWrite | FileShare.Delete);

            // The source file is opened before the entry exists, so a missing or locked file
            // throws without adding an entry to the archive.
            ZipArchiveEntry entry = destination.CreateEntry(entryName, compressionLevel);

            DateTime lastWrite = File.GetLastWriteTime(sourceFileName);

            // The `ZipArchiveEntry.LastWriteTime` setter will throw if `lastWrite` is < 1980
            // or > 2107. If so, just reset it to 1980.
            if (lastWrite.Year < 1980 || lastWrite.Year > 2107)
            {
                lastWrite = new DateTime(1980, 1, 1, 0, 0, 0);
            }

            entry.LastWriteTime = lastWrite;

            // The entry stream is disposed at the end of this block, which completes the entry's
            // data.
            using (Stream stream = entry.Open())
            {
                fs.CopyTo(stream);
            }
        }
    }
}
