/*
 * The slash-separated StructuredPath for web locations. The constructor percent-decodes the input
 * and drops trailing backslashes, so every later method works on the decoded form. SharePoint
 * detection, validity and the user-facing form all come from PathHelper. Name validation is
 * available only for SharePoint URLs and throws for any other URL. Combine and Create build new
 * UrlLikePath instances, which go through the same decoding.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using LorviLin.Common.PathAndNameValidation;

namespace LorviLin.Common.Helpers
{
  public class UrlLikePath : StructuredPath
  {
    protected override char Separator => PathHelper.UrlLikePathSeparator;

    public UrlLikePath(string path) : base(UnescapeUri(path))
    {
    }

    private static string UnescapeUri(string path)
    {
      if (path == null)
      {
        return null;
      }
      // The backslash at the end is only allowed in file system context
      return Uri.UnescapeDataString(path.TrimEnd(PathHelper.WindowsPathSeparator));
    }

    public override bool IsSharepoint()
    {
      return PathHelper.IsSharePointPath(PathAsString);
    }

    public override INameValidator GetNameValidator()
    {
      if (IsSharepoint())
      {
        return new SharePointNameValidator();
      }
      throw new NotImplementedException();
    }

    public override string GetNormalizedExpandedPath()
    {
      // Lower-cased, with trailing slashes removed; a null path stays null.
      return PathAsString?.ToLower()?.TrimEnd(PathHelper.UrlLikePathSeparator);
    }

    public override bool IsValid()
    {
      return PathHelper.IsOnlinePath(PathAsString);
    }

    public override bool IsSubPathOf(StructuredPath otherPath)
    {
      if (PathAsString == null || otherPath.PathAsString == null)
      {
        return false;
      }

      // Both paths must be URL-like; a file-system path is never treated as a parent here.
      return otherPath is UrlLikePath && PathHelper.IsUrlLikeSubpathOf(PathAsString, otherPath.PathAsString);
    }

    public override StructuredPath Combine(string relativePath)
    {
      return new UrlLikePath($"{PathAsString.TrimEnd(Separator)}{Separator}{relativePath}".TrimStart(Separator));
    }

    protected override StructuredPath Create(string path)
    {
      return new UrlLikePath(path);
    }

    public override void ShowInExplorer(bool isFolder)
    {
      // For a file, its parent location is opened instead of the file itself.
      Process.Start(isFolder ? PathAsString : Parent().PathAsString);
    }

    public override string GetUserFriendlyPath()
    {
      // A OneDrive personal URL is shown as its local synchronized path when that can be resolved;
      // otherwise the URL is shown unchanged.
      return PathHelper.MakeOneDrivePathAbsolute(PathAsString);
    }

    public override IEnumerable<string> GetPathSegments()
    {
      return InnerGetPathSegments().Skip(2);
    }
  }
}
