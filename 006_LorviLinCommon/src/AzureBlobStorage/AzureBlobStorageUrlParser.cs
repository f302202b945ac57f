/*
 * Recognises http or https URLs whose host is `<name>.blob.core.windows.net` and splits them into
 * the storage name (the host label before the first dot) and the library name (everything after
 * the host's slash). The getters rerun the regex on each call and return an empty string when the
 * path does not match. On a null path they throw, so callers check IsAzureBlobPath first.
 */
using System.Text.RegularExpressions;

namespace LorviLin.Common.AzureBlobStorage
{
    public class AzureBlobStorageUrlParser
    {
        private static readonly string UrlPattern = @"^https?://(?<StorageNameGroup>[^.]+)\.blob\.core\.windows\.net/(?<LibraryNameGroup>.+)$";
        private static readonly Regex UrlRegex = new Regex(UrlPattern, RegexOptions.Compiled | RegexOptions.IgnoreCase);

        private const string StorageNameGroup = "StorageNameGroup";
        private const string LibraryNameGroup = "LibraryNameGroup";

        private readonly string _path;

        public AzureBlobStorageUrlParser(string path)
        {
            _path = path;
        }

        public bool IsAzureBlobPath()
        {
            if (_path == null)
            {
                return false;
            }
            return UrlRegex.IsMatch(_path);
        }

        public string GetStorageName()
        {
            return UrlRegex.Match(_path).Groups[StorageNameGroup].Value;
        }

        public string GetLibraryName()
        {
            return UrlRegex.Match(_path).Groups[LibraryNameGroup].Value;
        }
    }
}
