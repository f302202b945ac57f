/*
 * Opens Windows Explorer on a directory, or on a file's folder with the file selected, after first
 * checking that the folder can be listed. The public entry dispatches on the runtime type of the
 * FileSystemInfo. Each Show overload runs ThrowIfInaccessible before starting explorer.exe, and
 * that check turns any listing failure into an ErrorMessageException with a localized message.
 */
using System;
using System.Diagnostics;
using System.IO;
using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;
using LorviLin.Common.Language;

namespace LorviLin.Common
{
    public static class ExplorerHelper
    {
        public static void ShowAndSelectIfFile(FileSystemInfo fileSystemInfo)
        {
            // A null argument matches no type pattern and falls to the default branch, as does any
            // other FileSystemInfo subclass.
            switch (fileSystemInfo)
            {
                case DirectoryInfo directory:
                    Show(directory);
                    break;
                case FileInfo file:
                    Show(file);
                    break;
                default:
                    throw new ArgumentOutOfRangeException("fileSystemInfo");
            }
        }

        private static void Show(FileInfo file)
        {
            var parentDirectory = file.Directory;
            // The check is skipped when FileInfo.Directory is null, but Explorer is still started.
            if (parentDirectory != null)
            {
                // Kind of a security net
                ThrowIfInaccessible(parentDirectory);
            }

            // "/select," makes Explorer open the containing folder with the given item
            // highlighted.
            Process.Start("explorer.exe", "/select, " + Escape(file.FullName));
        }

        private static void Show(DirectoryInfo directory)
        {
            // Kind of a security net
            ThrowIfInaccessible(directory);
            Process.Start("explorer.exe", Escape(directory.FullName));
        }

        private static string Escape(string path)
        {
            // Quoting keeps a path with spaces as one argument to explorer.exe.
            return "\"" + path + "\"";
        }

        public static void ThrowIfInaccessible(DirectoryInfo directory)
        {
            try
            {
                // Listing files is only a probe whose result is discarded: any exception means the
                // folder cannot be read now.
                directory.GetFiles();
            }
            catch (Exception exception)
            {
                // Network-path failures get their own message; every other failure gets the
                // general one. The original exception is kept as the inner exception.
                if (exception is IOException ioException && ioException.IsNetworkPathNotFoundError())
                {
                    throw new ErrorMessageException(string.Format(Messages.Instance.DirectoryInaccessibleBecauseNetworkIsInaccessible, directory.FullName), exception);
                }
                throw new ErrorMessageException(string.Format(Messages.Instance.DirectoryCurrentlyInaccessible, directory.FullName), exception);
            }
        }
    }
}
