/*
 * Extension methods on FileInfo that pass deletion to FileDeleter, copy a file to a fresh
 * temporary path and spot Office temporary files by name.
 */
using System.IO;
using LorviLin.Common.Config;
using LorviLin.Common.FileIO;

namespace LorviLin.Common.Extensions
{
    public static class FileInfoExtensions
    {
        public const string OfficeTempFilePrefix = "~$";
        public static void SaferDelete(this FileInfo fileInfo)
        {
            FileDeleter.SaferDelete(fileInfo);
        }

        public static void TrySaferDelete(this FileInfo fileInfo)
        {
            FileDeleter.TrySaferDelete(fileInfo);
        }

        public static FileInfo GetTemporaryCopy(this FileInfo fileInfo, bool keepExtension = false)
        {
            var result = FileSystem.CreateTempFileInfo(keepExtension ? fileInfo.Extension : string.Empty);

            // CopyTo is called without overwrite, so it throws if a file already exists at the
            // temporary path.
            fileInfo.CopyTo(result.FullName);

            return result;
        }

        public static bool IsOfficeTemporaryFile(this FileInfo fileInfo)
        {
            // The check is case-sensitive and uses the current culture.
            return fileInfo.Name.StartsWith(OfficeTempFilePrefix);
        }
    }
}
