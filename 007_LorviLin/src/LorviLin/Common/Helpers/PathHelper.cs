/*
 * Static string helpers for the two path families the program handles: backslash file-system paths
 * and slash-separated web URLs. The classification methods decide which online service a path
 * belongs to, several of them by parsing it with SharePointUrlParser or AzureBlobStorageUrlParser.
 * Normalization expands environment variables, unifies separators, collapses repeated backslashes,
 * lower-cases the text and appends a final backslash. Each normalized result is cached by its
 * input string for the life of the process. The combine, parent and name methods choose the
 * separator per path. The OneDrive helpers map personal SharePoint URLs to the local synchronized
 * folder named in the current user's environment registry key.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using LorviLin.Common.AzureBlobStorage;
using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;
using LorviLin.Common.Language;
using LorviLin.Common.SharePoint.DocumentLibrary;

namespace LorviLin.Common.Helpers
{
  public static class PathHelper
  {
    public const char WindowsPathSeparator = '\\';
    public const char UrlLikePathSeparator = '/';
    private const string OneDriveRegistryKey = @"HKEY_CURRENT_USER\Environment";
    private const string OneDriveRegistryValue = "OneDrive";

    public static bool IsOnlinePath(string path)
    {
      // A path counts as online when any one of the three service checks recognizes it.
      return IsSharePointPath(path) || IsAzureBlobStoragePath(path) || IsPitchlyPath(path);
    }

    public static bool IsHttps(string path)
    {
      // A null path yields false instead of throwing.
      return path?.StartsWith("https://", StringComparison.OrdinalIgnoreCase) ?? false;
    }

    public static bool IsHttpOrHttps(string path)
    {
      if (path == null)
      {
        return false;
      }
      return path.StartsWith("http://", StringComparison.OrdinalIgnoreCase) || path.StartsWith("https://", StringComparison.OrdinalIgnoreCase);
    }

    public static bool IsSharePointPath(string path)
    {
      if (path == null)
      {
        return false;
      }

      // The pitchly paths might be recognized as a sharepoint path. As we specify it in our own way, exclude it from this check
      if (IsPitchlyPath(path))
      {
        return false;
      }

      var sharepointUrlParser = new SharePointUrlParser(path);
      return sharepointUrlParser.IsSharepointUrl();
    }

    private static bool IsClassicSharePointPath(string path)
    {
      if (path == null)
      {
        return false;
      }
      var sharepointUrlParser = new SharePointUrlParser(path);
      return sharepointUrlParser.IsSharepointClassicUrl();
    }

    /// <summary>
    /// The lookbehind needs a character before the run, so a leading run is never shortened. For
    /// example, "\\srv\\a" becomes "\\srv\a", which keeps the UNC prefix.
    /// </summary>
    private static readonly Regex RemoveDuplicateBackslashesRegex = new Regex(@"(?<=.)\\+", RegexOptions.Compiled);

    /// <summary>
    /// Describe pitchly www url should be valid
    /// </summary>
    public static bool IsPitchlyPath(string path)
    {
      return path?.StartsWith("https://platform.pitchly.com/", StringComparison.OrdinalIgnoreCase) ?? false;
    }

    public static bool IsBrandfetchPath(string path)
    {
      // The match is a case-insensitive substring anywhere in the path, not only in the host.
      return path.ContainsWithStringComparison("logodatabase", StringComparison.OrdinalIgnoreCase);
    }

    public static bool IsOneDrivePath(string path)
    {
      if (path == null)
      {
        return false;
      }

      var sharepointUrlParser = new SharePointUrlParser(path);
      return sharepointUrlParser.IsPersonalRepositoryUrl();
    }

    public static bool IsValidWindowsPath(string value)
    {
      // Environment variables are expanded only when a percent sign is present.
      if (value.Contains("%"))
      {
        value = Environment.ExpandEnvironmentVariables(value);
      }

      Uri uriResult;
      // A drive-letter path parses as a host-less file URI, which counts as loopback, and
      // "\\server\share" counts as UNC. Relative paths fail here.
      bool uriIsCorrect = Uri.TryCreate(value, UriKind.Absolute, out uriResult) && uriResult != null && (uriResult.IsLoopback || uriResult.IsUnc);
      if (!uriIsCorrect)
      {
        return false;
      }

      try
      {
        // Only the constructor runs, as a check that .NET accepts the path syntax; the directory
        // does not need to exist.
        new DirectoryInfo(value);
      }
      catch
      {
        return false;
      }

      return true;
    }

    /// <summary>
    /// Matches two or more dot-separated labels made of letters, digits and inner hyphens:
    /// "example.com" matches, while "localhost" and "-a.com" do not.
    /// </summary>
    private static readonly Regex DomainRegex = new Regex(@"^(([a-zA-Z0-9]|[a-zA-Z0-9][a-zA-Z0-9\-]*[a-zA-Z0-9])\.)+([A-Za-z0-9]|[A-Za-z0-9][A-Za-z0-9\-]*[A-Za-z0-9])$", RegexOptions.Compiled);

    private static string ComputeNormalizedFileSystemPath(string path)
    {
      // Worked example: "C:/Data//Logs" gains a trailing backslash and then has its slashes turned
      // into backslashes, giving "C:\Data\\Logs\". The next step collapses that to
      // "c:\data\logs\".
      var expandedPath = GetPathWithLastSlash(Environment.ExpandEnvironmentVariables(path), '\\').Replace('/', '\\');
      return RemoveDuplicateBackslashesRegex.Replace(expandedPath, '\\'.ToString()).ToLower();
    }

    // Local cache
    private static readonly ConcurrentDictionary<string, string> WindowsFullPathMap = new ConcurrentDictionary<string, string>();

    public static string GetNormalizedExpandedPath(string path)
    {
      // Entries are never evicted, and two spellings of the same location are computed and stored
      // separately. A null key makes GetOrAdd throw, so callers test for null first.
      return WindowsFullPathMap.GetOrAdd(path, ComputeNormalizedFileSystemPath);
    }

    public static string Combine(params string[] pathSegments)
    {
      // No segments yields an empty string.
      if (pathSegments.Length == 0)
      {
        return "";
      }
      else
      {
        var first = pathSegments.First();
        var others = pathSegments.Skip(1);

        return CombineWith(first, others);
      }
    }

    public static string CombineWith(string firstSegment, IEnumerable<string> otherSegments)
    {
      // Only the first segment decides the separator for the whole result.
      var separator = IsHttpOrHttps(firstSegment) ? '/' : '\\';
      // The first segment loses only trailing separators, while later ones are trimmed on both
      // sides. Union also drops any segment equal to an earlier one, so Combine("a", "b", "b")
      // gives "a\b".
      var cleanPaths =
        firstSegment.TrimEnd(separator)
        .Yield()
        .Union(otherSegments.Select(p => p.Trim(separator)));

      return string.Join(separator.ToString(), cleanPaths);
    }

    public static string GetFileOrFolderName(string path)
    {
      char separator = IsHttpOrHttps(path) ? '/' : '\\';
      // Trimming first keeps a trailing separator from producing an empty name, e.g. "C:\a\b\"
      // gives "b".
      var trimed = path.Trim(separator);
      var splitted = trimed.Split(separator);
      return splitted.Last();
    }

    public static string GetParentPath(string path)
    {
      char separator = IsHttpOrHttps(path) ? '/' : '\\';
      var trimed = path.Trim(separator);
      var splitted = trimed.Split(separator);
      var parts = splitted.Take(splitted.Length - 1).ToArray();
      return $"{string.Join($"{separator}", parts)}{separator}";
    }

    private static string GetPathWithLastSlash(string path, char separator)
    {
      // Leaves exactly one trailing separator, e.g. "a\\\" becomes "a\".
      return path.TrimEnd(separator) + separator;
    }

    public static bool IsWindowsFileSystemSubPathOf(string path, string otherPath)
    {
      var normalizedPath = GetNormalizedExpandedPath(path);
      var normalizedOtherPath = GetNormalizedExpandedPath(otherPath);
      // Both sides end in a backslash, so "c:\data\sub\" is under "c:\data\" but "c:\database\" is
      // not.
      return normalizedPath.StartsWith(normalizedOtherPath);
    }

    public static bool IsUrlLikeSubpathOf(string path, string otherPath)
    {
      // The same prefix rule as the file-system check, using a trailing slash and a lower-cased
      // comparison.
      path = GetPathWithLastSlash(path, '/').ToLower();
      otherPath = GetPathWithLastSlash(otherPath, '/').ToLower();

      return path.StartsWith(otherPath);
    }

    public static bool FileExistsInOneDriveOrInFileSystem(string path)
    {
      // The OneDrive mapping is tried first; then the string is tested directly as a local file.
      return OneDriveFileExists(path) || File.Exists(path);
    }

    public static void ThrowExistingItemException(StructuredPath fullPath)
    {
      throw new ErrorMessageException(string.Format(Messages.Instance.Common.ItemAlreadyExists, fullPath.FileOrFolderName, fullPath.Parent().FileOrFolderName));
    }

    private static bool OneDriveFileExists(string url)
    {
      try
      {
        // Any exception from reading the registry or parsing the URL is read as "not present".
        return File.Exists(GetAbsoluteOneDrivePath(url));
      }
      catch
      {
        return false;
      }
    }

    public static string MakeOneDrivePathAbsolute(string path)
    {
      // Falls back to the input unchanged when it is not a OneDrive URL or no local folder is
      // configured.
      return IsOneDrivePath(path) ? GetAbsoluteOneDrivePath(path) ?? path : path;
    }

    private static string GetAbsoluteOneDrivePath(string url)
    {
      // The local OneDrive root is the "OneDrive" value under the current user's environment key;
      // if it is absent, no mapping exists.
      object registryValue = Registry.GetValue(OneDriveRegistryKey, OneDriveRegistryValue, null);
      if (registryValue == null)
      {
        return null;
      }

      var urlParser = new SharePointUrlParser(url);
      var relativeUrl = urlParser.GetRelativePersonalFilePath();
      // The URL's relative part is switched to backslashes and appended to the local root.
      relativeUrl = relativeUrl.Replace('/', '\\');
      return Path.Combine(registryValue.ToString(), relativeUrl);
    }

    public static bool IsAzureBlobStoragePath(string path)
    {
      return new AzureBlobStorageUrlParser(path).IsAzureBlobPath();
    }

    public static PathType ResolvePathType(string path)
    {
      var structuredPath = path.ToStructuredPath();
      // Any result other than UrlLikePath is reported as UNC.
      if (structuredPath.GetType() != typeof(UrlLikePath))
      {
        return PathType.UNC;
      }
      // Azure Blob is checked before classic SharePoint, and any remaining URL is classed as
      // SharePoint on premises.
      if (IsAzureBlobStoragePath(structuredPath.PathAsString))
      {
        return PathType.AzureBlob;
      }
      else if (IsClassicSharePointPath(structuredPath.PathAsString))
      {
        return PathType.SharePoint;
      }
      return PathType.SharePointOnPremises;
    }

    /// <summary>
    /// Check the URL is Valid domain or not
    /// </summary>
    public static bool IsValidDomain(string urlString)
    {
      // Input Given is WWW URL
      return DomainRegex.IsMatch(urlString);
    }

    private static readonly Regex WwwRegex = new Regex(@"^www[0-9]*\.", RegexOptions.Compiled);

    /// <summary>
    /// Describe the domain from URL
    /// </summary>
    /// <param name="url">URL</param>
    /// <returns>domain</returns>
    public static string GetDomainFromUrl(string url)
    {
      string urlString = url.Replace("https://", "");
      urlString = urlString.Replace("http://", "");

      urlString = WwwRegex.Replace(urlString, "", 1);
      string[] urlArray = urlString.Split(new string[] { "/" }, StringSplitOptions.None);
      string domain = urlArray[0];
      return domain;
    }

    /// <summary>
    /// <para>Retourne le nouveau chemin d'accès à un fichier de chemin d'accès passé en paramètre concaténé avec un suffix.</para>
    /// <para>Le fichier n'existe pas.</para>
    /// </summary>
    /// <param name="filepath">Chemin d'accès du fichier à suffixer</param>
    /// <param name="suffix">Suffixe à ajouter au fichier</param>
    /// <returns>Nouveau chemin d'accès ne donnant pas sur un fichier existant.</returns>
    public static string GetSuffixedPathForNewFile(string filepath, string suffix)
    {
      var mask = GetSuffixedFilepathMask(filepath, suffix);

      // Counter 0 adds no digits. Then 1, 2 and so on are tried until no file exists, e.g.
      // "report_copy.docx", then "report_copy1.docx".
      int count = 0;
      while (true)
      {
        string countText = count > 0 ? count.ToString() : "";
        var proposedFilePath = string.Format(mask, countText);

        if (!FileExistsInOneDriveOrInFileSystem(proposedFilePath))
        {
          return proposedFilePath;
        }

        count = count + 1;
      }
    }

    private static string GetSuffixedFilepathMask(string filepath, string suffix)
    {
      var filepathParent = GetParentPath(filepath);
      var filename = GetFileNameWithoutExtensionNorSuffix(filepath, suffix);
      var extension = Path.GetExtension(filepath);
      // The "{0}" placeholder is left for string.Format, which fills in the counter between the
      // suffix and the extension.
      return $"{filepathParent}{filename}{suffix}{"{0}"}{extension}";
    }

    private static string GetFileNameWithoutExtensionNorSuffix(string filepath, string suffix)
    {
      var filename = Path.GetFileNameWithoutExtension(filepath);

      // Strips a suffix already present plus any digits after it, so copies do not stack. With
      // suffix "_copy", "report_copy2" becomes "report". A name without the suffix is left
      // unchanged.
      var match = Regex.Match(filename, "^(?<name>.*)" + Regex.Escape(suffix ?? "") + @"\d*$");
      if (match.Success)
      {
        filename = match.Groups["name"].Value;
      }

      return filename;
    }
  }
}
