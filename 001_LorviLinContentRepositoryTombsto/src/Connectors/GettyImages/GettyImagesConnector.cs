/*
 * Connects the content repository to the Getty Images API for image search, subscription products
 * and image download. Every request goes through GetResponseAsync, which adds a bearer token and
 * the API key, rejects non-success responses and hands the open response to a caller-supplied
 * parser. Search builds its query through GettyImagesFilters, and accessibility and filter values
 * both draw on the products list. Templates are fixed to one empty template that cannot be saved
 * or deleted.
 */
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Linq;
using System.Threading.Tasks;
using Newtonsoft.Json;
using LorviLin.Common.Authentication;
using LorviLin.Common.Enums;
using LorviLin.Common.Logging;
using LorviLin.Common.Network;
using LorviLin.Common.Network.WebRequest;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Features;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors.GettyImages
{
    internal class GettyImagesConnector : IConnector, INameValidatorProvider
    {
        /// <summary>
        /// The application id doubles as the Api-Key header value and as the OAuth client id.
        /// </summary>
        private readonly string _apiKey;
        private readonly OAuthService _oAuthService;
        public string SourceUri { get; } = "https://api.gettyimages.com";
        public string ConfigurationFolderLocation => SourceUri;
        public DataSourceFeatures Features => DataSourceFeatures.None;

        public GettyImagesConnector(OAuthConfig config)
        {
            _apiKey = config.ApplicationId;
            _oAuthService = new OAuthService(new System.Uri("https://api.gettyimages.com/oauth2/auth/"),
                config.ApplicationId, new System.Uri(config.RedirectUri));
        }

        public Task<List<Field>> GetSchemaAsync()
        {
            return Task.FromResult(GettyImagesFilters.GetFields());
        }

        public Task<List<IContentTemplate>> GetTemplatesAsync()
        {
            return Task.FromResult(new List<IContentTemplate> { new EmptyContentTemplate() });
        }

        /// <summary>
        /// This method is not async, so the exception is thrown at the call itself rather than
        /// through the returned task.
        /// </summary>
        public Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile)
        {
            throw new System.NotSupportedException();
        }

        public Task DeleteTemplateAsync(string templateName)
        {
            throw new System.NotSupportedException();
        }

        public async Task<AccessibilityType> GetAccessibilityAsync()
        {
            try
            {
                // Any failure here, including getting the token or a non-success status, falls
                // into the catch and reports ConnectionError; an empty product list means
                // NoAccess.
                var subscriptions = await GetSubscriptionsAsync();
                return subscriptions.Any() ? AccessibilityType.View : AccessibilityType.NoAccess;
            }
            catch (System.Exception e)
            {
                Log.Error("Cannot access GettyImages", e);
                return AccessibilityType.ConnectionError;
            }
        }

        public async Task<SearchResults<byte[]>> GetSearchResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, int? skip = null, IFilter sortFilter = null,
            bool ascending = true)
        {
            const int lim = 12;
            var effectiveLimit = limit ?? lim;
            // Converts an offset to a 1-based page, using 12 when no limit is given: skip 24 with
            // limit 12 gives page 3, while skip 5 gives page 1 because integer division drops the
            // remainder.
            int page = ((skip ?? 0) / effectiveLimit) + 1;
            var queryParams = GettyImagesFilters.GetQueryParams(DiscardUnsupportedFilters(activeFilters));
            queryParams.Add("page", $"{page}");
            queryParams.Add("page_size", $"{effectiveLimit}");
            if (!string.IsNullOrEmpty(searchString))
            {
                queryParams.Add("phrase", searchString);
            }

            return await GetResponseAsync(HttpMethod.Get,
                async response =>
                {
                    var payload = JsonConvert.DeserializeObject<SearchResponse>(await response.Content.ReadAsStringAsync());
                    var metaData = payload.Images.Select(GettyImagesFilters.GetMetadataFromResult);
                    // The response's ResultCount becomes Total, and the requested page size
                    // becomes Limit.
                    return new SearchResults<byte[]>(metaData.ToList(), payload.ResultCount, effectiveLimit);
                },BuildUri(queryParams, "/v3/search/images/"));
        }

        public async Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            // Image path fields offer no selectable values, so an empty list is returned without
            // calling the API.
            if (field.Type == FieldType.ImagePath)
            {
                return new object[0];
            }

            // GetSubscriptionsAsync is passed as a callback, not invoked here, so the products
            // request depends on GettyImagesFilters calling it.
            return await GettyImagesFilters.GetPossibleValuesAsync(field, GetSubscriptionsAsync);
        }

        public async Task<string> DownloadImageToLocalPathAsync(string imageIdentifier)
        {
            // POSTs with the image identifier as a trailing path fragment, writes the body bytes
            // to a temporary file and returns DownloadHelper's result.
            return await GetResponseAsync(HttpMethod.Post,
                async response => DownloadHelper.WriteBytesToLocalTemporaryFile(await response.Content.ReadAsByteArrayAsync()),
                BuildUri(null, "/v3/downloads/images/", imageIdentifier ));
        }

        private List<IFilter> DiscardUnsupportedFilters(List<IFilter> filters)
        {
            // NotNullFilter instances are dropped before the query is built; all other filters
            // pass through unchanged.
            return filters.Where(f => !(f is NotNullFilter)).ToList();
        }

        private async Task<List<object>> GetSubscriptionsAsync()
        {
            return await GetResponseAsync(HttpMethod.Get,
                async response =>
                {
                    var payload = JsonConvert.DeserializeObject<ProductsResponse>(await response.Content.ReadAsStringAsync());
                    return payload.Products.Select(p =>
                    {
                        // Product types with a known friendly name are shown by that name, and
                        // others by their raw type string.
                        return GettyImagesFilters.SubscriptionFriendlyNames.TryGetValue(p.ProductType, out var friendlyName) ? friendlyName : p.ProductType;
                    }).Cast<object>().ToList();
                },
                BuildUri(null, "/v3/products/"));
        }

        private async Task<T> GetResponseAsync<T>(HttpMethod method, System.Func<HttpResponseMessage, Task<T>> act, string requestUri)
        {
            var request = new HttpRequestMessage(method, requestUri);
            request.Headers.Authorization = new AuthenticationHeaderValue("Bearer", await _oAuthService.GetTokenAsync());
            request.Headers.Add("Api-Key", _apiKey);

            using (var client = new HttpClient(HttpClientWrapper.GetClientHandler()))
            using (var response = await client.SendAsync(request))
            {
                // Throws HttpRequestException on any non-2xx status, so parsers only see
                // successful responses.
                response.EnsureSuccessStatusCode();
                // The parser must finish reading the content here, because the response and client
                // are disposed once it returns.
                return await act(response);
            }
        }

        private string BuildUri(Dictionary<string, string> queryParameters, params string[] fragments)
        {
            // A null dictionary passes null for the query, as the products and download calls do.
            return HttpRequestHelper.GetUrl(queryParameters?.ToList(), SourceUri, fragments);
        }

        public INameValidator GetNameValidator()
        {
            return new AlwaysValidNameValidator();
        }
    }
}
