/*
 * Deletes files and folders with one retry. A first failure is logged at info level, the
 * attributes of the target are reset to Normal (for folders, also everything inside it), and the
 * delete is tried again. A second failure is logged as an error and rethrown. The Try variants
 * wrap these calls, catch any exception and only log it. Content deletion removes a folder's files
 * and subfolders but keeps the folder itself.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using LorviLin.Common.Logging;

namespace LorviLin.Common.FileIO
{
    /// <summary>
    /// Custom IO file deletion that tries harder to delete a file than System.IO.FileInfo.Delete()
    /// </summary>
    public class FileDeleter
    {
        
        public static void SaferDelete(string filePath)
        {
            SaferDelete(new FileInfo(filePath));
        }

        public static void SaferDelete(FileInfo fileInfo)
        {
            // A missing file is not an error; the method returns without logging.
            if (!File.Exists(fileInfo.FullName)) return;

            if (DeleteFile(fileInfo, true)) return;
            // Resetting to Normal clears flags such as ReadOnly that can make the first Delete
            // call fail.
            TrySetAttributesToNormal(fileInfo);
            DeleteFile(fileInfo, false);
        }


        public static void TrySaferDelete(string filePath)
        {
            try
            {
                // This also catches exceptions from the FileInfo constructor, such as one for an
                // invalid path string.
                TrySaferDelete(new FileInfo(filePath));
            }
            catch (Exception e)
            {
                LogDeleteError(filePath, e);
            }
        }

        public static void TrySaferDelete(FileInfo fileInfo)
        {
            try
            {
                SaferDelete(fileInfo);
            }
            catch (Exception e)
            {
                LogDeleteError(fileInfo.FullName, e);
            }
        }

        public static void SaferDeleteContent(DirectoryInfo directoryinfo)
        {
            if (!directoryinfo.Exists) return;
            var folders = directoryinfo.GetDirectories().ToList();
            var files = directoryinfo.GetFiles().ToList();
            // Both lists are captured before any deletion, so entries created afterwards are not
            // touched.
            SaferDeleteContent(folders, files);
        }
        
        public static void SaferDeleteContent(List<DirectoryInfo>folders, List<FileInfo> files)
        {
            // Files go first, then subfolders with their content. The first entry that still fails
            // on retry throws and stops the remaining deletions.
            files.ForEach(SaferDelete);
            folders.ForEach(SaferDeleteFolderAndContent);
        }
        public static void TryDeleteEmptyFolder(string path)
        {
            try { DeleteEmptyFolder(new DirectoryInfo(path)); }
            catch (Exception e) { LogDeleteError(path, e); }
        }

        private static void DeleteEmptyFolder(DirectoryInfo folder)
        {
            // A non-recursive delete throws when the folder still has entries, and
            // TryDeleteEmptyFolder only logs that.
            folder.Delete(false);
        }


        public static void SaferDeleteFolderAndContent(string filePath)
        {
            SaferDeleteFolderAndContent(new DirectoryInfo(filePath));
        }

        public static void SaferDeleteFolderAndContent(DirectoryInfo directoryInfo)
        {
            if (!directoryInfo.Exists) return;
            if (DeleteFolderAndContent(directoryInfo, true)) return;

            TrySetAttributesToNormalRecursively(directoryInfo);
            DeleteFolderAndContent(directoryInfo, false);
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
            catch (Exception e)
            {
                LogDeleteError(directoryInfo.FullName, e);
            }
        }

        /// <summary>
        /// firstTry decides the outcome of a failure: return false so the caller can retry, or log
        /// an error and rethrow with the original stack trace.
        /// </summary>
        private static bool DeleteFolderAndContent(DirectoryInfo directoryInfo, bool firstTry)
        {
            try
            {
                directoryInfo.Delete(true);
                return true;
            }
            catch (Exception e)
            {
                if (firstTry)
                {
                    Log.Info($"Couldn't delete directory {directoryInfo.FullName} on first try, will try again", e);
                    return false;
                }
                
                Log.Error($"Couldn't delete directory {directoryInfo.FullName}", e);
                throw;
            }
        }

        /// <summary>
        /// Marks the method as non-user code, so the debugger steps over it when Just My Code is
        /// enabled.
        /// </summary>
        [DebuggerNonUserCode]
        private static bool DeleteFile(FileInfo fileInfo, bool firstTry)
        {
            try
            {
                fileInfo.Delete();
                return true;
            }
            catch (Exception e)
            {
                if (firstTry)
                {
                    Log.Info($"Couldn't delete file {fileInfo.FullName} on first try, will try again", e);
                    return false;
                }
                
                Log.Error($"Couldn't delete file {fileInfo.FullName}", e);
                throw;
            }
        }




        private static void TrySetAttributesToNormal(FileSystemInfo fileSystemInfo)
        {
            try
            {
                // Failures are logged and swallowed so that the retry delete still runs and
                // reports the real error.
                fileSystemInfo.Attributes = FileAttributes.Normal;
            }
            catch (Exception e)
            {
                Log.Error($"Couldn't set file or folder {fileSystemInfo.FullName} attributes to normal", e);
            }
        }

        private static void TrySetAttributesToNormalRecursively(DirectoryInfo directoryInfo)
        {
            TrySetAttributesToNormal(directoryInfo);
            try
            {
                // AllDirectories lists every nested file and folder. ToList finishes the
                // enumeration first, so an enumeration error skips resetting any of the content.
                directoryInfo.GetFileSystemInfos("*", SearchOption.AllDirectories).ToList()
                    .ForEach(TrySetAttributesToNormal);
            }
            catch (Exception e)
            {
                Log.Error($"Couldn't set folder {directoryInfo.FullName} and its content attributes to normal", e);
            }
        }

        private static void LogDeleteError(string path, Exception exception)
        {
            // Only the exception message is logged, at info level, and the exception does not
            // propagate to the caller.
            Log.Info($"Couldn't delete file / folder / folder content '{path}': {exception.Message}");
        }

    }
}
