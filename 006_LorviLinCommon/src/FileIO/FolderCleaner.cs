/*
 * Deletes the oldest files, by last write time across all subdirectories, until a folder's total
 * size is back under a byte limit. Clean takes a fresh snapshot into _files on every call, and
 * FreeUpSpace and DeleteFiles then work on that list, so they rely on Clean having run first.
 */
namespace LorviLin.Common.FileIO
{
    using Logging;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    public class FolderCleaner : IFolderCleaner
    {
        private readonly string _directoryPath;
        private readonly long _byteLimit;
        private IList<FileInfo> _files;

        public FolderCleaner(string directoryPath, long byteLimit)
        {
            _directoryPath = directoryPath;
            _byteLimit = byteLimit;
        }

        public void Clean()
        {
            _files = GetDirectoryFiles(_directoryPath);
            var directorySize = GetDirectorySize();

            // A size exactly equal to the limit goes on, but the space to free is then 0, so no
            // file is deleted.
            if (directorySize < _byteLimit)
            {
                return;
            }

            Log.Info($"Directory {_directoryPath} has size {directorySize}. Limit is {_byteLimit}, " +
                "so older files will be deleted in order to comply with this limit.");

            var minimumSpaceToBeFreed = directorySize - _byteLimit;
            FreeUpSpace(minimumSpaceToBeFreed);
        }

        // Ordered from oldest (index 0) to newest (last index)
        private static IList<FileInfo> GetDirectoryFiles(string directoryPath) =>
            Directory.GetFiles(directoryPath, "*", SearchOption.AllDirectories)
                .Select(path => new FileInfo(path))
                .OrderBy(file => file.LastWriteTimeUtc)
                .ToList();

        private long GetDirectorySize() =>
            _files.Sum(file => file.Length);

        private void FreeUpSpace(long minimumSpaceToBeFreed)
        {
            var spaceFreed = 0L;
            var numberOfFilesToDelete = 0;

            // Files are counted from the oldest until their sizes cover the excess: with 150 bytes
            // to free and oldest files of 100, 80 and 50 bytes, the first two (180 bytes) are
            // deleted.
            while (spaceFreed < minimumSpaceToBeFreed)
            {
                spaceFreed += _files[numberOfFilesToDelete].Length;
                numberOfFilesToDelete++;
            }

            Log.Debug($"Deleting {numberOfFilesToDelete} files to free up {spaceFreed} bytes.");
            DeleteFiles(numberOfFilesToDelete);
        }

        private void DeleteFiles(int numberOfFilesToDelete)
        {
            _files
                .Take(numberOfFilesToDelete)
                .ToList()
                .ForEach(FileDeleter.TrySaferDelete);
        }
    }
}
