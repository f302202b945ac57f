/*
 * Connects the content repository to an HTTP content API: schema, templates, distinct values and
 * searches are requested from the base URL plus a fixed path segment, and filters are sent as a
 * JSON body of conditions. Every request goes through DoHttpRequestAsync, which creates a fresh
 * HttpClient, adds a bearer token when the constructor set up an authenticator, checks the status
 * code and deserializes the JSON reply. Search previews arrive as base64 and are decoded to bytes
 * before return.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;
using LorviLin.Common.Authentication;
using LorviLin.Common.Collections;
using LorviLin.Common.Enums;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.Common.Network;
using LorviLin.Common.Network.WebRequest;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors.LorviLinApi
{
    class LorviLinApiConnector : IConnector, INameValidatorProvider
    {
        private const string ContentApiTokenFileName = "ContentApiToken.bin3";

        private const string Schema = "schema";
        private const string Templates = "templates";
        private const string Values = "values";
        private const string Search = "search";

        public string SourceUri => _url;
        public string ConfigurationFolderLocation => _url;
        /// <summary>
        /// Template save and delete are not among these flags, and both methods throw
        /// NotSupportedException.
        /// </summary>
        public DataSourceFeatures Features => DataSourceFeatures.InsertAll | DataSourceFeatures.SortResults | DataSourceFeatures.SaveSearch;

        private readonly string _url;
        private readonly AzureAuthenticationMsal _msalAuthenticator;
        private readonly string _scope;
        public LorviLinApiConnector(string url, ActiveDirectoryAppConfig config)
        {
            _url = url;

            // When authentication is off, _msalAuthenticator and _scope stay null, and
            // HandleAuthenticationAsync then sends requests with no Authorization header.
            if (!IsAuthenticationEnabled(config))
            {
                Log.Error($"No authentication parameters provided for the Content Api. Requests will be sent without authentication.");
                return;
            }

            _msalAuthenticator = new AzureAuthenticationMsal(ContentApiTokenFileName, config.Tenant, config.ApplicationId, config.RedirectUri, "");
            _scope = $"api://{config.ApplicationId}/read";
        }

        public async Task<List<Field>> GetSchemaAsync()
        {
            string requestUri = HttpRequestHelper.GetUrl(null, _url, Schema);
            return await DoHttpRequestAsync<List<Field>>(client => client.GetAsync(requestUri));
        }

        public Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile)
        {
            throw new NotSupportedException();
        }

        public Task DeleteTemplateAsync(string templateName)
        {
            throw new NotSupportedException();
        }

        public async Task<AccessibilityType> GetAccessibilityAsync()
        {
            try
            {
                // An empty schema counts as reachable but misconfigured; a failed request, a
                // non-success status or a null reply (Any throws on null) falls to the catch and
                // reports Inaccessible.
                bool connectionOk = (await GetSchemaAsync()).Any();
                return connectionOk ? AccessibilityType.Accessible : AccessibilityType.InvalidConfiguration;
            }
            catch (Exception requestException)
            {
                Log.Error("Cannot connect to LorviLinApi", requestException);
                return AccessibilityType.Inaccessible;
            }
        }

        public async Task<SearchResults<byte[]>> GetSearchResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, int? skip = null, IFilter sortFilter = null, bool ascending = true)
        {
            // Active filters become the JSON POST body, while text search, paging and sorting
            // travel as query parameters.
            var requestContent = BuildRequestContent(ConditionHelper.BuildConditions(SourceUri, activeFilters));
            var parameters = BuildSearchQueryParameters(searchString, limit, skip, sortFilter, ascending);

            string url = HttpRequestHelper.GetUrl(parameters, _url, Search);
            var unprocessedResults = await DoHttpRequestAsync<SearchResults<string>>(client => client.PostAsync(url, requestContent));

            // Each preview is decoded from base64, and Total and Limit are copied from the reply.
            return new SearchResults<byte[]>(unprocessedResults.Results.Select(DecodeBase64).ToList(), unprocessedResults.Total, unprocessedResults.Limit, 0);
        }

        public async Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            var conditions = ConditionHelper.BuildConditions(SourceUri, activeFilters);
            var requestContent = BuildRequestContent(conditions);
            string requestUri = HttpRequestHelper.GetUrl(null, _url, Values, field.Name);

            return await DoHttpRequestAsync<List<object>>(client => client.PostAsync(requestUri, requestContent));
        }

        public async Task<string> DownloadImageToLocalPathAsync(string imageIdentifier)
        {
            return await DownloadHelper.DownloadBytesToLocalFileAsync(imageIdentifier);
        }

        public async Task<List<IContentTemplate>> GetTemplatesAsync()
        {
            string requestUri = HttpRequestHelper.GetUrl(null, _url, Templates);
            // Deserialized as the concrete ContentTemplate, since Json.NET cannot create interface
            // instances without type information, then cast to the interface.
            var templates = await DoHttpRequestAsync<List<ContentTemplate>>(client => client.GetAsync(requestUri));

            return templates.Cast<IContentTemplate>().ToList();
        }

        private bool IsAuthenticationEnabled(ActiveDirectoryAppConfig config)
        {
            // Any one non-empty value among Tenant, ApplicationId and RedirectUri enables
            // authentication; a null config or all three empty disables it.
            return config != null && (!string.IsNullOrEmpty(config.Tenant) || !string.IsNullOrEmpty(config.ApplicationId) || !string.IsNullOrEmpty(config.RedirectUri));
        }

        /// <summary>
        /// Only supplied values become parameters, e.g. search abc, limit 10, no skip, sorting on
        /// field Name descending gives query=abc, limit=10, sortBy=Name, ascending=False; ascending
        /// is sent only with a sort field, and bool.ToString yields True or False.
        /// </summary>
        private static List<KeyValuePair<string, string>> BuildSearchQueryParameters(string searchString, int? limit, int? skip, IFilter sortFilter, bool ascending)
        {
            var parameters = new List<KeyValuePair<string, string>>();
            if (!string.IsNullOrEmpty(searchString))
                parameters.Add(new KeyValuePair<string, string>("query", searchString));
            if (limit.HasValue)
                parameters.Add(new KeyValuePair<string, string>("limit", limit.ToString()));
            if (skip.HasValue)
                parameters.Add(new KeyValuePair<string, string>("skip", skip.ToString()));
            if (sortFilter != null)
            {
                parameters.Add(new KeyValuePair<string, string>("sortBy", sortFilter.Field.Name));
                parameters.Add(new KeyValuePair<string, string>("ascending", ascending.ToString()));
            }

            return parameters;
        }

        private static StringContent BuildRequestContent(Conditions conditions)
        {
            // Serializes the conditions as a JSON object of string keys to value lists, UTF-8
            // encoded with the JSON MIME type.
            return new StringContent(JsonConvert.SerializeObject(conditions), Encoding.UTF8, MimeTypesHelper.GetMimeType(CommonExtensions.Json));
        }

        private async Task<T> DoHttpRequestAsync<T>(Func<HttpClient, Task<HttpResponseMessage>> request)
        {
            string json = await GetResponseContentAsync<T>(request);
            return JsonConvert.DeserializeObject<T>(json);
        }

        /// <summary>
        /// Being protected virtual, a derived class can replace how the response text is obtained.
        /// The HttpClient and the response are disposed after each call, so nothing is shared
        /// between requests.
        /// </summary>
        protected virtual async Task<string> GetResponseContentAsync<T>(Func<HttpClient, Task<HttpResponseMessage>> request)
        {
            using (var client = new HttpClient(HttpClientWrapper.GetClientHandler()))
            {
                // The token must be on the client's default headers before the request delegate
                // runs.
                await HandleAuthenticationAsync(client);

                using (var response = await request(client))
                {
                    // Any non-success status throws HttpRequestException here, before the body is
                    // read.
                    response.EnsureSuccessStatusCode();

                    return await response.Content.ReadAsStringAsync();
                }
            }
        }

        private async Task HandleAuthenticationAsync(HttpClient client)
        {
            if (_msalAuthenticator == null)
                return;

            // Requests a token for the read scope, accepting any non-null result, and sets it as
            // the bearer Authorization header of this client only.
            var jwtString = await _msalAuthenticator.GetMultiTenantAuthenticationTokenAsync(new[] { _scope }, tk => tk != null, null, TokenOptions.CanInteract);
            client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("bearer", jwtString);
        }

        private static SearchResult<byte[]> DecodeBase64(SearchResult<string> encodedResult)
        {
            return new SearchResult<byte[]>(
                encodedResult.Id, 
                encodedResult.LastModificationDate, 
                encodedResult.Preview != null ? Convert.FromBase64String(encodedResult.Preview) : null, 
                encodedResult.Metadata
            );
        }

        public INameValidator GetNameValidator()
        {
            return new AlwaysValidNameValidator();
        }
    }

    /// <summary>
    /// Request body model: string keys mapping to lists of values, serialized as a plain JSON
    /// object by BuildRequestContent.
    /// </summary>
    class Conditions : Dictionary<string, List<object>>
    {
        public Conditions(IDictionary<string, List<object>> dictionary) : base(dictionary) { }
        public Conditions() { }
    }
}
