using System;
using System.Text.RegularExpressions;
using LorviLin.Common.AzureBlobStorage;

namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    /// <summary>
    /// Splits the address of a document library item into its site collection, library and path
    /// inside the library: https://host[/sites|teams|personal/NAME]/LIBRARY[/PATH].
    /// Any http(s) address other than an Azure blob one is taken for SharePoint (on premises when its
    /// host is not *.sharepoint.com); a personal site (OneDrive) sits on a *-my.sharepoint.com host.
    /// </summary>
    public class SharePointUrlParser
    {
        private static readonly Regex UrlRegex = new Regex(
            @"^(?<Site>https?://[^/]+(/(sites|teams|personal)/[^/]+)?)(/(?<Library>[^/]+)(/(?<Path>.*?))?)?/?$",
            RegexOptions.Compiled | RegexOptions.IgnoreCase);

        private static readonly Regex ClassicHostRegex = new Regex(@"^https?://[^/]+\.sharepoint\.com(/|$)", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        private static readonly Regex PersonalRegex = new Regex(@"^https?://[^/]+-my\.sharepoint\.com/personal/", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        private readonly string _url;

        public SharePointUrlParser(string url)
        {
            _url = url == null ? null : Uri.UnescapeDataString(url);
        }

        public bool IsSharepointUrl()
        {
            return _url != null && UrlRegex.IsMatch(_url) && !new AzureBlobStorageUrlParser(_url).IsAzureBlobPath();
        }

        public bool IsSharepointClassicUrl()
        {
            return IsSharepointUrl() && ClassicHostRegex.IsMatch(_url);
        }

        public bool IsPersonalRepositoryUrl()
        {
            return _url != null && PersonalRegex.IsMatch(_url);
        }

        public string GetSiteCollectionUrl()
        {
            return Match("Site");
        }

        public string GetLibraryName()
        {
            return Match("Library");
        }

        /// <summary>
        /// The path inside the personal library, with '/' separators: what the user's OneDrive folder holds under its root.
        /// </summary>
        public string GetRelativePersonalFilePath()
        {
            return IsPersonalRepositoryUrl() ? Match("Path") : null;
        }

        private string Match(string group)
        {
            var match = UrlRegex.Match(_url ?? string.Empty);
            if (!match.Success)
            {
                throw new ArgumentException($"Not a SharePoint address: {_url}");
            }
            return match.Groups[group].Value;
        }
    }
}
