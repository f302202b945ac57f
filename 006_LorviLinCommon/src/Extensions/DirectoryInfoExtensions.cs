using System;
using System.IO;
using System.Linq;
using LorviLin.Common.FileIO;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.Extensions
{
    public static class DirectoryInfoExtensions
    {
        public static void SaferDeleteContent(this DirectoryInfo directory)
        {
            FileDeleter.SaferDeleteContent(directory);
        }

        public static void SaferDeleteFolderAndContent(this DirectoryInfo directory)
        {
            FileDeleter.SaferDeleteFolderAndContent(directory);
        }

        /// <summary>
        /// Copies the folder's files and subfolders into the destination folder, created when missing;
        /// a file already there is replaced.
        /// </summary>
        public static void CopyTo(this DirectoryInfo source, DirectoryInfo destination)
        {
            destination.Create();
            foreach (var file in source.GetFiles())
            {
                file.CopyTo(Path.Combine(destination.FullName, file.Name), true);
            }
            foreach (var subDirectory in source.GetDirectories())
            {
                subDirectory.CopyTo(new DirectoryInfo(Path.Combine(destination.FullName, subDirectory.Name)));
            }
        }

        public static void TrySaferDeleteFolderAndContent(this DirectoryInfo directory)
        {
            FileDeleter.TrySaferDeleteFolderAndContent(directory);
        }

        public static bool IsEmpty(this DirectoryInfo directory)
        {
            return !directory.EnumerateFileSystemInfos().Any();
        }

        public static bool IsSubFolderOf(this DirectoryInfo directory, DirectoryInfo otherDirectory)
        {
            return PathHelper.IsWindowsFileSystemSubPathOf(directory.FullName, otherDirectory.FullName);
        }

        /// <summary>
        /// True when a file cannot be created in the folder.
        /// </summary>
        public static bool IsReadOnly(this DirectoryInfo directory)
        {
            var probe = Path.Combine(directory.FullName, Path.GetRandomFileName());
            try
            {
                using (File.Create(probe, 1, FileOptions.DeleteOnClose))
                {
                }
                return false;
            }
            catch (Exception)
            {
                return true;
            }
        }
    }
}
