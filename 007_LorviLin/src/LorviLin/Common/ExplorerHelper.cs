/*
 * Opens Windows Explorer on a folder, or on a file's folder with that file selected. First it
 * checks that the folder can be listed. ShowAndSelectIfFile picks the overload by runtime type,
 * and each overload calls ThrowIfInaccessible before starting explorer.exe. That check turns any
 * listing failure into an ErrorMessageException with a localized message. A missing network path
 * gets its own message, separate from other failures.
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
      switch (fileSystemInfo)
      {
        case DirectoryInfo directoryInfo:
          Show(directoryInfo);
          return;
        case FileInfo fileInfo:
          Show(fileInfo);
          return;
        default:
          // Only DirectoryInfo and FileInfo are handled; any other FileSystemInfo subtype is
          // rejected here.
          throw new ArgumentOutOfRangeException(nameof(fileSystemInfo));
      }
    }

    private static void Show(FileInfo file)
    {
      DirectoryInfo fileDirectory = file.Directory;
      // When the file has no parent directory, the access check is skipped and Explorer is started
      // anyway.
      if (fileDirectory != null)
      {
        ThrowIfInaccessible(fileDirectory);
      }

      // The "/select," switch makes Explorer open the containing folder with this file
      // highlighted.
      Process.Start("explorer.exe", "/select, " + Escape(file.FullName));
    }

    private static void Show(DirectoryInfo directory)
    {
      ThrowIfInaccessible(directory);
      Process.Start("explorer.exe", Escape(directory.FullName));
    }

    private static string Escape(string path)
    {
      // Quoting keeps a path that contains spaces as a single Explorer argument.
      return "\"" + path + "\"";
    }

    public static void ThrowIfInaccessible(DirectoryInfo directory)
    {
      try
      {
        // The listing is only a probe for access; the returned files are discarded.
        directory.GetFiles();
      }
      catch (Exception exception)
      {
        if (exception is IOException ioException && ioException.IsNetworkPathNotFoundError())
        {
          throw new ErrorMessageException(string.Format(Messages.Instance.DirectoryInaccessibleBecauseNetworkIsInaccessible, directory.FullName), exception);
        }

        throw new ErrorMessageException(string.Format(Messages.Instance.DirectoryCurrentlyInaccessible, directory.FullName), exception);
      }
    }
  }
}
