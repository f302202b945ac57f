using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;

namespace LorviLin.Common.Network.WebRequest
{
    /// <summary>
    /// Sends the suite's web requests: a new HttpClient per request, on a handler the interceptors
    /// configure, each message passing through them (and carrying BearerToken when set) before it is sent.
    /// </summary>
    public class HttpClientWrapper : IHttpClientWrapper
    {
        private readonly IList<IHttpInterceptor> _interceptors;
        private TimeSpan? _timeout;

        public string BearerToken { get; set; }

        public HttpClientWrapper() : this(Enumerable.Empty<IHttpInterceptor>())
        {
        }

        public HttpClientWrapper(IEnumerable<IHttpInterceptor> interceptors)
        {
            _interceptors = (interceptors ?? Enumerable.Empty<IHttpInterceptor>()).ToList();
        }

        /// <summary>
        /// A handler with the suite's settings, for callers that make their own HttpClient.
        /// </summary>
        public static HttpClientHandler GetClientHandler()
        {
            var handler = new HttpClientHandler();
            ConfigureHandler(handler);
            return handler;
        }

        /// <summary>
        /// Goes through the system proxy with the user's credentials and accepts compressed answers.
        /// </summary>
        public static void ConfigureHandler(HttpClientHandler handler)
        {
            handler.UseProxy = true;
            handler.DefaultProxyCredentials = CredentialCache.DefaultCredentials;
            handler.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
        }

        public void SetTimeout(TimeSpan timeout)
        {
            _timeout = timeout;
        }

        public Task<HttpResponseMessage> DoGetRequestAsync(string url)
        {
            return SendAsync(new HttpRequestMessage(HttpMethod.Get, url));
        }

        public async Task<string> DoGetRequestAndReadResponseAsync(string url)
        {
            using (var response = await DoGetRequestAsync(url).ConfigureAwait(false))
            {
                return await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            }
        }

        /// <summary>
        /// Throws HttpRequestException when the status is not a success. contentType, when given, is the accepted type.
        /// </summary>
        public async Task<string> DoGetRequestAndReadResponseOrThrowAsync(string url, string contentType)
        {
            var message = new HttpRequestMessage(HttpMethod.Get, url);
            if (contentType != null)
            {
                message.Headers.Accept.Add(new MediaTypeWithQualityHeaderValue(contentType));
            }
            using (var response = await SendAsync(message).ConfigureAwait(false))
            {
                response.EnsureSuccessStatusCode();
                return await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            }
        }

        public Task<HttpResponseMessage> DoPostRequestAsync(string url, HttpContent content)
        {
            return SendAsync(new HttpRequestMessage(HttpMethod.Post, url) { Content = content });
        }

        public Task<HttpResponseMessage> DoPostRequestAsync(string url, string contentType, string content)
        {
            return DoPostRequestAsync(url, new StringContent(content ?? string.Empty, Encoding.UTF8, contentType));
        }

        public async Task<string> DoPostRequestAndReadResponseAsync(string url, string contentType, string content)
        {
            using (var response = await DoPostRequestAsync(url, contentType, content).ConfigureAwait(false))
            {
                return await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            }
        }

        public async Task<string> DoPostRequestAndReadResponseOrThrowAsync(string url, string contentType, string content)
        {
            using (var response = await DoPostRequestAsync(url, contentType, content).ConfigureAwait(false))
            {
                response.EnsureSuccessStatusCode();
                return await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            }
        }

        /// <summary>
        /// The response is read into memory before the client goes, so the caller can use it afterwards.
        /// </summary>
        private async Task<HttpResponseMessage> SendAsync(HttpRequestMessage message)
        {
            var handler = new HttpClientHandler();
            ConfigureHandler(handler);
            foreach (var interceptor in _interceptors)
            {
                await interceptor.ConfigureClientHandlerAsync(handler).ConfigureAwait(false);
            }
            using (var client = new HttpClient(handler))
            {
                if (_timeout.HasValue)
                {
                    client.Timeout = _timeout.Value;
                }
                if (BearerToken != null)
                {
                    message.Headers.Authorization = new AuthenticationHeaderValue("Bearer", BearerToken);
                }
                foreach (var interceptor in _interceptors)
                {
                    await interceptor.OnBeforeRequestSentAsync(message).ConfigureAwait(false);
                }
                var response = await client.SendAsync(message, HttpCompletionOption.ResponseContentRead).ConfigureAwait(false);
                await response.Content.LoadIntoBufferAsync().ConfigureAwait(false);
                return response;
            }
        }
    }
}
