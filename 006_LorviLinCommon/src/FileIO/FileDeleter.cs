/*
 * Deletes files, folders and folder contents with one retry. A first delete that fails is logged
 * at info level and returns false. Attributes are then reset to Normal (recursively for folders),
 * and a second attempt either succeeds or logs an error and rethrows. Targets that do not exist
 * are skipped without error. The Try variants wrap these calls, swallow any exception and log only
 * its message.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using LorviLin.Common.Logging;
using LorviLin.Common.Extensions;

namespace LorviLin.Common.FileIO
{
    public class FileDeleter
    {
        public static void SaferDelete(string filePath)
        {
            SaferDelete(new FileInfo(filePath));
        }

        public static void SaferDelete(FileInfo fileInfo)
        {
            // File.Exists queries the disk at call time, so a file that is already gone returns
            // quietly instead of failing in DeleteFile.
            if (!File.Exists(fileInfo.FullName))
                return;

            if (DeleteFile(fileInfo, firstTry: true))
                return;

            // Clearing attributes such as ReadOnly lets the second delete succeed. If the reset
            // itself fails it is only logged, so the second attempt still runs and throws the real
            // delete error.
            TrySetAttributesToNormal(fileInfo);
            DeleteFile(fileInfo, firstTry: false);
        }

        public static void TrySaferDelete(string filePath)
        {
            try
            {
                // Because the FileInfo is built inside the try, an invalid path string is also
                // caught and logged rather than thrown.
                TrySaferDelete(new FileInfo(filePath));
            }
            catch (Exception exception)
            {
                LogDeleteError(filePath, exception);
            }
        }

        public static void TrySaferDelete(FileInfo fileInfo)
        {
            try
            {
                SaferDelete(fileInfo);
            }
            catch (Exception exception)
            {
                LogDeleteError(fileInfo.FullName, exception);
            }
        }

        public static void SaferDeleteContent(DirectoryInfo directoryinfo)
        {
            if (!directoryinfo.Exists)
                return;

            // Only immediate children are listed here; deeper levels go through the recursive
            // folder delete.
            List<DirectoryInfo> folders = directoryinfo.GetDirectories().ToList();
            List<FileInfo> files = directoryinfo.GetFiles().ToList();

            SaferDeleteContent(folders, files);
        }

        public static void SaferDeleteContent(List<DirectoryInfo> folders, List<FileInfo> files)
        {
            // Files go first, then each subfolder with everything in it; the folder passed in is
            // kept.
            files.ForEach(SaferDelete);
            folders.ForEach(SaferDeleteFolderAndContent);
        }

        public static void TryDeleteEmptyFolder(string path)
        {
            try
            {
                DeleteEmptyFolder(new DirectoryInfo(path));
            }
            catch (Exception exception)
            {
                LogDeleteError(path, exception);
            }
        }

        private static void DeleteEmptyFolder(DirectoryInfo folder)
        {
            // A non-recursive delete throws IOException if the folder still has content, which
            // TryDeleteEmptyFolder logs and swallows.
            folder.Delete(recursive: false);
        }

        public static void SaferDeleteFolderAndContent(string filePath)
        {
            SaferDeleteFolderAndContent(new DirectoryInfo(filePath));
        }

        public static void SaferDeleteFolderAndContent(DirectoryInfo directoryInfo)
        {
            if (!directoryInfo.Exists)
                return;

            if (DeleteFolderAndContent(directoryInfo, firstTry: true))
                return;

            // Every nested entry has its attributes reset before the second recursive delete,
            // because a single read-only file makes the whole recursive delete fail.
            TrySetAttributesToNormalRecursively(directoryInfo);
            DeleteFolderAndContent(directoryInfo, firstTry: false);
        }

        public static void TrySaferDeleteFolderAndContent(string filePath)
        {
            TrySaferDeleteFolderAndContent(new DirectoryInfo(filePath));
        }

        public static void TrySaferDeleteFolderAndContent(DirectoryInfo directoryInfo)
        {
            try
            {
                SaferDeleteFolderAndContent(directoryInfo);
            }
            catch (Exception exception)
            {
                LogDeleteError(directoryInfo.FullName, exception);
            }
        }

        private static bool DeleteFolderAndContent(DirectoryInfo directoryInfo, bool firstTry)
        {
            try
            {
                directoryInfo.Delete(recursive: true);
                return true;
            }
            catch (Exception exception)
            {
                // The first failure is reported as a retry at info level; only the second failure
                // is an error and propagates to the caller.
                if (firstTry)
                {
                    Log.Info("Couldn't delete directory " + directoryInfo.FullName + " on first try, will try again", exception);
                    return false;
                }
                else
                {
                    Log.Error("Couldn't delete directory " + directoryInfo.FullName, exception);
                    throw;
                }
            }
        }

        /// <summary>
        /// The attribute marks the method as non-user code, so a debugger with Just My Code enabled
        /// steps over it.
        /// </summary>
        [DebuggerNonUserCode]
        private static bool DeleteFile(FileInfo fileInfo, bool firstTry)
        {
            try
            {
                fileInfo.Delete();
                return true;
            }
            catch (Exception exception)
            {
                if (firstTry)
                {
                    Log.Info("Couldn't delete file " + fileInfo.FullName + " on first try, will try again", exception);
                    return false;
                }
                else
                {
                    Log.Error("Couldn't delete file " + fileInfo.FullName, exception);
                    throw;
                }
            }
        }

        private static void TrySetAttributesToNormal(FileSystemInfo fileSystemInfo)
        {
            try
            {
                fileSystemInfo.Attributes = FileAttributes.Normal;
            }
            catch (Exception exception)
            {
                Log.Error("Couldn't set file or folder " + fileSystemInfo.FullName + " attributes to normal", exception);
            }
        }

        private static void TrySetAttributesToNormalRecursively(DirectoryInfo directoryInfo)
        {
            TrySetAttributesToNormal(directoryInfo);
            try
            {
                // If listing the subtree throws, no nested entry is reset. Failures on single
                // entries are logged by TrySetAttributesToNormal and do not stop the loop.
                directoryInfo.GetFileSystemInfos(searchPattern: "*", searchOption: SearchOption.AllDirectories).ToList().ForEach(TrySetAttributesToNormal);
            }
            catch (Exception exception)
            {
                Log.Error("Couldn't set folder " + directoryInfo.FullName + " and its content attributes to normal", exception);
            }
        }

        private static void LogDeleteError(string path, Exception exception)
        {
            // Logged at info level with the message only, without a stack trace.
            Log.Info("Couldn't delete file / folder / folder content '" + path + "': " + exception.Message);
        }
    }
}
