/*
 * The Windows file-system kind of StructuredPath, separated by backslashes. Validation,
 * normalization and containment checks are delegated to PathHelper. Because of that, normalized
 * forms are the cached, lower-cased, backslash-terminated strings PathHelper computes. GetFileInfo
 * and GetDirectoryInfo build .NET objects from that normalized form. ShowInExplorer passes those
 * objects to ExplorerHelper through the ShowInFileExplorer extension. GetPathSegments regroups the
 * raw segments so that a UNC server or a drive letter stays one root segment.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.Common.PathAndNameValidation;

namespace LorviLin.Common.Helpers
{
  public class FileSystemPath : StructuredPath
  {
    protected override char Separator => PathHelper.WindowsPathSeparator;

    public FileSystemPath(string path) : base(path)
    {
    }

    public override bool IsSharepoint()
    {
      return false;
    }

    public override INameValidator GetNameValidator()
    {
      return new FileSystemNameValidator();
    }

    public override string GetNormalizedExpandedPath()
    {
      // A null path stays null here, because PathHelper's cache cannot take a null key.
      return PathAsString != null ? PathHelper.GetNormalizedExpandedPath(PathAsString) : null;
    }

    public override bool IsValid()
    {
      return PathHelper.IsValidWindowsPath(PathAsString);
    }

    public override bool IsSubPathOf(StructuredPath otherPath)
    {
      if (PathAsString == null || otherPath.PathAsString == null)
      {
        return false;
      }

      // Containment is only decided between two file-system paths; comparing with a URL path
      // always yields false.
      return otherPath is FileSystemPath && PathHelper.IsWindowsFileSystemSubPathOf(PathAsString, otherPath.PathAsString);
    }

    public override StructuredPath Combine(string relativePath)
    {
      return new FileSystemPath(Path.Combine(PathAsString, relativePath));
    }

    protected override StructuredPath Create(string path)
    {
      return new FileSystemPath(path);
    }

    public FileInfo GetFileInfo()
    {
      // The normalized form ends with a backslash, so it is trimmed to name the file itself, e.g.
      // "C:\A\b.txt" becomes "c:\a\b.txt\" and then "c:\a\b.txt".
      var normalizedPath = GetNormalizedExpandedPath().TrimEnd(Separator);
      return new FileInfo(normalizedPath);
    }

    public DirectoryInfo GetDirectoryInfo()
    {
      var normalizedPath = GetNormalizedExpandedPath();
      return new DirectoryInfo(normalizedPath);
    }

    public override void ShowInExplorer(bool isFolder)
    {
      if (isFolder)
      {
        GetDirectoryInfo().ShowInFileExplorer();
      }
      else
      {
        GetFileInfo().ShowInFileExplorer();
      }
    }

    public override string GetUserFriendlyPath()
    {
      return PathAsString;
    }

    public override IEnumerable<string> GetPathSegments()
    {
      var pathSegments = InnerGetPathSegments();
      // For a UNC path, the third raw segment becomes one root with a leading double backslash and
      // the first three are dropped, e.g. raw "", "", "srv", "share" gives "\\srv", "share".
      if (PathAsString.StartsWith(@"\\") && pathSegments.Length > 2)
      {
        return $@"\\{pathSegments[2]}".Yield().Concat(pathSegments.Skip(3));
      }

      // A drive segment such as "C:" gets the separator appended, giving "C:\", so it reads as a
      // root.
      if (pathSegments.Any() && pathSegments[0].EndsWith(":"))
      {
        return $"{pathSegments[0]}{Separator}".Yield().Concat(pathSegments.Skip(1));
      }
      return pathSegments;
    }
  }
}
