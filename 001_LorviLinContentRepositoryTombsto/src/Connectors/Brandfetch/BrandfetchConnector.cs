/*
 * Exposes Brandfetch logo search as a data source connector. A search string is reduced to a
 * domain and passed to an IBrandfetchProxy, which returns one page of logos. Each logo becomes a
 * search result keyed by its preferred image URL, with metadata that includes a popup preview
 * link. The schema, templates and possible values are fixed, and saving or deleting templates
 * throws NotSupportedException. Reachability is probed through the proxy's domain lookup, and the
 * proxy's HasMoreToDisplay, read right after each fetch, drives the reported total.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading.Tasks;

using LorviLin.Common.Enums;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch.DTOs;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch
{
    internal class BrandfetchConnector : IConnector, INameValidatorProvider
    {
        private const string Id = "id";
        private const string Svg = "svg";
        private const string Png = "png";
        private const string Jpeg = "jpeg";
        /// <summary>
        /// Page size sent to the proxy on every search; the caller's limit is not used for the
        /// request, so each call asks for 9 logos starting at skip.
        /// </summary>
        private const int RetrieveLimitCount = 9;

        /// <summary>
        /// A search string that should always get results, used to check that Brandfetch can be reached
        /// </summary>
        private const string SearchStringThatShouldGetResults = "a";

        private readonly IBrandfetchProxy _brandfetchProxy;

        public BrandfetchConnector(IBrandfetchProxy brandfetchProxy)
        {
            _brandfetchProxy = brandfetchProxy;
        }

        public INameValidator GetNameValidator() => new AlwaysValidNameValidator();

        public string SourceUri => string.Empty;

        public string ConfigurationFolderLocation => string.Empty;

        public DataSourceFeatures Features => DataSourceFeatures.StoreSelection;

        public Task<List<Field>> GetSchemaAsync()
        {
            // The schema is a single optional, editable, non-filterable text field named id, the
            // same key under which each result stores a Guid in its metadata.
            return Task.FromResult(new List<Field>{ new Field(Id, Id, FieldType.Text, isRequired: false, isEditable: true, isFilterable: false, string.Empty)});
        }

        public Task<List<IContentTemplate>> GetTemplatesAsync()
        {
            return Task.FromResult(new List<IContentTemplate> { new EmptyContentTemplate() });
        }

        public Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile)
        {
            throw new NotSupportedException();
        }

        /// <remarks>
        /// Brandfetch <see href="https://brandfetch.com/developers#rate-limits">limits requests</see>,
        /// so this method asks the proxy for a single page of logos per call.
        /// </remarks>
        public async Task<SearchResults<byte[]>> GetSearchResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null,
                                                                       int? skip = null, IFilter sortFilter = null, bool ascending = true)
        {
            // Null or empty input returns an empty page without calling the proxy.
            if (string.IsNullOrEmpty(searchString))
            {
                return CreateEmptyResults(limit);
            }

            // The search string passes through PathHelper.GetDomainFromUrl; the rewrite is logged
            // only when it actually changes the string.
            var searchStringForBrandfetch = PathHelper.GetDomainFromUrl(searchString);

            if (searchStringForBrandfetch != searchString)
            {
                Log.Info($"Brandfetch: changed the search string from {searchString} to {searchStringForBrandfetch}");
            }

            var results = (await _brandfetchProxy.GetLogosAsync(searchStringForBrandfetch, RetrieveLimitCount, skip))
                         .Select(ToSearchResult).ToList();

            // HasMoreToDisplay is read immediately after the fetch, so it describes the page just
            // retrieved. When more exist, the total is reported as one past this page so the
            // caller sees another page to request: skip 18 gives 18 + 9 + 1 = 28. Otherwise the
            // total is exact: skip 18 with 5 logos gives 23. A null skip counts as 0.
            bool hasMoreResults = _brandfetchProxy.HasMoreToDisplay;
            return new SearchResults<byte[]>(results, hasMoreResults ? skip.GetValueOrDefault() + RetrieveLimitCount + 1 : skip.GetValueOrDefault() + results.Count,
                                             limit.GetValueOrDefault(), invalidItemCount: 0);
        }

        private static SearchResults<byte[]> CreateEmptyResults(int? limit)
        {
            return new SearchResults<byte[]>(new List<SearchResult<byte[]>>(), 0, limit.GetValueOrDefault(), 0);
        }

        private static SearchResult<byte[]> ToSearchResult(LogoDTO logo)
        {
            // An SVG entry is preferred as the result's source; failing that, the first listed
            // format is used.
            var format = logo.formats.Find(x => x.format == Svg) ??
                         logo.formats.First(); // IMPORTANT: we assume that each item has at least one format, otherwise it fails
            var popupPreviewFormat = GetPopupPreviewFormatOrNothing(logo);

            // The id is a new Guid on every conversion, so the same logo gets a different id in
            // each search; PopupPreviewUri is null when the logo has no PNG or JPEG entry.
            var metadata = new Dictionary<string, object>
            {
                {Id, Guid.NewGuid()}, {"src", format.src}, {"PopupPreviewUri", popupPreviewFormat?.src}, {"format", format.format}
            };

            // The image URL doubles as the result id, the timestamp is the conversion time, and no
            // preview bytes are attached.
            return new SearchResult<byte[]>(format.src, DateTime.Now, null, metadata);
        }

        private static FormatDTO GetPopupPreviewFormatOrNothing(LogoDTO logoDTO)
        {
            // Returns the first PNG or JPEG entry in list order, or null when there is none.
            return logoDTO.formats.Find(x => x.format == Png || x.format == Jpeg);
        }

        public Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            return Task.FromResult((IReadOnlyList<object>) new object[0]);
        }

        public async Task<string> DownloadImageToLocalPathAsync(string imageIdentifier)
        {
            return await _brandfetchProxy.DownloadImageToLocalPathAsync(imageIdentifier);
        }

        public Task DeleteTemplateAsync(string templateName)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Searches the proxy's domain cache with a one-letter string. A non-empty result means
        /// Accessible, while an empty result or any exception is logged and reported as
        /// PathNotFound.
        /// </summary>
        public async Task<AccessibilityType> GetAccessibilityAsync()
        {
            try
            {
                var results = await _brandfetchProxy.GetDomainsCacheAsync(SearchStringThatShouldGetResults);

                if (results.Any())
                {
                    return AccessibilityType.Accessible;
                }

                Log.Error("Brandfetch returned no result");
            }
            catch (Exception e)
            {
                Log.Error("Cannot connect to Brandfetch", e);
            }

            return AccessibilityType.PathNotFound;
        }
    }

    /// <summary>
    /// Carries only the HTTP status code; no message or inner exception is set.
    /// </summary>
    public class BrandfetchException : Exception
    {
        public HttpStatusCode StatusCode { get; }

        public BrandfetchException(HttpStatusCode statusCode)
        {
            StatusCode = statusCode;
        }
    }
}
