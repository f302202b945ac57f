/*
 * Extension entry point that passes any FileSystemInfo to ExplorerHelper for display.
 */
using System.IO;

namespace LorviLin.Common.Extensions
{
  public static class FileSystemInfoExtensions
  {
    public static void ShowInFileExplorer(this FileSystemInfo fileSystemInfo)
    {
      ExplorerHelper.ShowAndSelectIfFile(fileSystemInfo);
    }
  }
}
