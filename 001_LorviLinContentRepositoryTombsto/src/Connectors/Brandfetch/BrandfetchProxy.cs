using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Runtime.Remoting.Messaging;
using System.Threading.Tasks;
using System.Windows.Forms;
using LorviLin.Common.Config;
using LorviLin.Common.Helpers;
using LorviLin.Common.Network;
using LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch.DTOs;
using LorviLin.SQLiteWrapper;


namespace LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch
{
    /// <summary>
    /// Keeps state across calls: the last search string, its domains still to fetch and the logos
    /// already fetched, so later pages of the same search reuse earlier results.
    /// </summary>
    public class BrandfetchProxy : IBrandfetchProxy
    {
        /// <summary>
        /// Prefix that makes a search look up a single domain directly, e.g. "domain:example.com"
        /// fetches only example.com.
        /// </summary>
        public const string DomainSearchIndicator = "domain:";

        private static string BrandSearchUri
        {
            get
            {
                return EndPoints.PortalPublicApiDomain + "/providers/brandfetch/search/{0}";
            }
        }

        private static string SourceUri
        {
            get
            {
                return EndPoints.PortalPublicApiDomain + "/providers/brandfetch/brands/{0}";
            }
        }

        public bool HasMoreToDisplay { get; private set; }

        public BrandfetchProxy(UserIdentificationInfoDTO userIdentificationInfoDTO)
        {
            _userIdentificationInfoDTO = userIdentificationInfoDTO;
            _logosCache = new List<LogoDTO>();
            _domains = new Queue<string>();
        }

        public async Task<List<LogoDTO>> GetLogosAsync(string searchString, int limit, int? skip = null)
        {
            var isDomainSearch = searchString.StartsWith(DomainSearchIndicator);

            // A new search string throws away the cache and the domain queue; repeating the same
            // string only pages further into what is cached.
            if (_cachedSearchString != searchString)
            {
                _logosCache.Clear();
                // For a domain search the queue holds just the text after the prefix.
                _domains = isDomainSearch
                    ? new Queue<string>(new List<string>() { searchString.Remove(0, DomainSearchIndicator.Length) })
                    : await GetDomainsCacheAsync(searchString);
                _cachedSearchString = searchString;
            }

            // A null skip starts at the first logo.
            return await GetFromLogosCacheAsync(limit, skip ?? 0);
        }

        /// <summary>
        /// Asks the search endpoint for brands and queues their domains in response order.
        /// </summary>
        public async Task<Queue<string>> GetDomainsCacheAsync(string searchString)
        {
            var requestUri = string.Format(BrandSearchUri, searchString);
            var response = await GetResponseWithAuthAsync(HttpMethod.Get,
                async response => await DeserializeAsync<List<SearchDTO>>(response), requestUri);

            // A JSON "null" body deserializes to null and gives an empty queue.
            if (response == null)
            {
                return new Queue<string>();
            }

            var domains = response.Select(dto => dto.domain).ToList();

            // With no hits, text that itself looks like a domain is still tried as one.
            if (!domains.Any() && searchString.IsValidDomain())
            {
                domains.Add(searchString);
            }

            return new Queue<string>(domains);
        }

        private async Task<List<LogoDTO>> GetFromLogosCacheAsync(int limit, int skip)
        {
            var logos = await GetLogosAsync(limit, skip);

            // True when the cache holds logos past this page or domains are still unfetched. E.g.
            // limit 10, skip 20 and 35 cached logos: 35 > 30, so more remain.
            HasMoreToDisplay = logos.Count > limit + skip || _domains.Count > 0;

            return logos.Skip(skip).Take(limit).ToList();
        }

        private async Task<List<LogoDTO>> GetLogosAsync(int limit, int skip)
        {
            var logos = _logosCache;

            // Fetches one domain at a time until this page can be filled. E.g. limit 10, skip 20
            // needs 30 logos, or stops once the queue is empty.
            while (logos.Count < limit + skip && _domains.Count > 0)
            {
                var newLogos = await GetNextLogosAsync();
                logos.AddRange(newLogos);
            }

            return logos;
        }

        /// <summary>
        /// Returns the next non-empty batch of logos and appends it to the cache. Returns an empty
        /// list once no domains remain.
        /// </summary>
        private async Task<List<LogoDTO>> GetNextLogosAsync()
        {
            var newLogos = await DequeueLogosFromDomainsAsync();

            newLogos = RemovePhotographicAndPortraitLogos(newLogos);

            // Domains that give no logos are skipped until one does or the queue runs out.
            while (newLogos.Count < 1)
            {
                if (_domains.Count < 1)
                {
                    return new List<LogoDTO>();
                }

                newLogos = await DequeueLogosFromDomainsAsync();
            }

            _logosCache = _logosCache.Concat(newLogos).ToList();

            return newLogos;
        }

        private async Task<List<LogoDTO>> DequeueLogosFromDomainsAsync()
        {
            // Dequeue throws on an empty queue, so callers check _domains.Count first.
            var logosDTO = await GetAllLogosForDomainAsync(_domains.Dequeue());

            return logosDTO.logos;
        }

        /// <summary>
        /// Drops any logo carrying a "portrait" or "photographic" tag. Tags must match exactly.
        /// </summary>
        private static List<LogoDTO> RemovePhotographicAndPortraitLogos(IEnumerable<LogoDTO> newLogos)
        {
            return newLogos.Where(x =>
                ForbiddenTags.Exists(forbiddenTag => x.tags.Contains(forbiddenTag)) == false).ToList();
        }

        private async Task<LogosDTO> GetAllLogosForDomainAsync(string domain)
        {
            var requestUri = string.Format(SourceUri, domain);
            return await GetResponseWithAuthAsync(HttpMethod.Get,
                async response => await DeserializeAsync<LogosDTO>(response), requestUri);
        }

        /// <summary>
        /// Sends without the portal's authentication, on a new HttpClient that is disposed after
        /// each call.
        /// </summary>
        private async Task<T> GetResponseAsync<T>(HttpMethod method, Func<HttpResponseMessage, Task<T>> act, string requestUri)
        {
            var request = new HttpRequestMessage(method, requestUri);
            using (var client = new HttpClient(LorviLin.Common.Network.WebRequest.HttpClientWrapper.GetClientHandler()))
            using (var response = await client.SendAsync(request))
            {
                return await ActIfSuccessCodeAsync(act, response);
            }
        }

        private async Task<T> GetResponseWithAuthAsync<T>(HttpMethod method, Func<HttpResponseMessage, Task<T>> act,
            string requestUri)
        {
            using (var response = await SendWithAuthAsync(method, requestUri))
            {
                return await ActIfSuccessCodeAsync(act, response);
            }
        }

        /// <summary>
        /// Any non-success status throws BrandfetchException with that code. The callback runs only
        /// on success.
        /// </summary>
        private static async Task<T> ActIfSuccessCodeAsync<T>(Func<HttpResponseMessage, Task<T>> act,
            HttpResponseMessage response)
        {
            if (!response.IsSuccessStatusCode)
            {
                throw new BrandfetchException(response.StatusCode);
            }

            var t = await act.Invoke(response);
            return t;
        }

        private static async Task<T> DeserializeAsync<T>(HttpResponseMessage response)
        {
            var responseText = await response.Content.ReadAsStringAsync();
            return JsonConvert.DeserializeObject<T>(responseText);
        }

        /// <summary>
        /// imageIdentifier is used as the request URI. Returns what WriteBytesToLocalTemporaryFile
        /// returns for the downloaded bytes.
        /// </summary>
        public async Task<string> DownloadImageToLocalPathAsync(string imageIdentifier)
        {
            var image = await GetResponseAsync(HttpMethod.Get, async (response) =>
            {
                var bytes = await response.Content.ReadAsByteArrayAsync();
                return DownloadHelper.WriteBytesToLocalTemporaryFile(bytes);
            }

                , imageIdentifier);

            return image;
        }

        private async Task<HttpResponseMessage> SendWithAuthAsync(HttpMethod httpMethod, string requestPath)
        {
            using (var client = new EncryptedHttpClient(EndPoints.TargetEnvironment, _brandfetchRequestTimeOut))
            {
                // The server authorization strategy wraps the AES key header strategy, so both
                // apply to each request.
                var headerEncryptionStrategy = (IHeaderEncryptionStrategy)new AesKeyHeaderEncryption();
                headerEncryptionStrategy = new WithServerAuthorizationEncryption(headerEncryptionStrategy, _userIdentificationInfoDTO);

                return await client.SendAsync(httpMethod, new Uri(requestPath), headerEncryptionStrategy, null, "application/json");
            }
        }

        /// <summary>
        /// Timeout for authenticated portal requests only.
        /// </summary>
        private readonly TimeSpan _brandfetchRequestTimeOut = TimeSpan.FromMinutes(1);

        private static readonly List<string> ForbiddenTags = new List<string>() { "portrait", "photographic" };
        private readonly UserIdentificationInfoDTO _userIdentificationInfoDTO;
        private Queue<string> _domains;
        private string _cachedSearchString;
        private List<LogoDTO> _logosCache;

        /// <summary>
        /// Same search endpoint as GetDomainsCacheAsync, but leaves the cache alone and adds no
        /// domain fallback.
        /// </summary>
        public async Task<List<LogoDBPreSearchResult>> GetPreSearchResultsAsync(string searchString)
        {
            var requestUri = string.Format(BrandSearchUri, searchString);
            var response = await GetResponseWithAuthAsync(HttpMethod.Get,
                async response => await DeserializeAsync<List<SearchDTO>>(response), requestUri);

            // A JSON "null" body gives no suggestions.
            if (response == null)
            {
                return new List<LogoDBPreSearchResult>();
            }

            return response.Select(ToPreSearchResult).ToList();
        }

        private static LogoDBPreSearchResult ToPreSearchResult(SearchDTO searchDTO)
        {
            return new LogoDBPreSearchResult(searchDTO.domain, searchDTO.name, searchDTO.icon);
        }
    }
}
