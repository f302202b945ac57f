using System;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Config;
using LorviLin.Common.Network.WebRequest;

namespace LorviLin.Common.Network
{
    /// <summary>
    /// Sends requests to the vendor's services of an environment, each encoded by its IHeaderEncryptionStrategy.
    /// </summary>
    public class EncryptedHttpClient : IDisposable
    {
        private readonly HttpClient _client;

        public TargetEnvironment TargetEnvironment { get; }

        public EncryptedHttpClient(TargetEnvironment targetEnvironment, TimeSpan timeout)
        {
            TargetEnvironment = targetEnvironment;
            _client = new HttpClient(HttpClientWrapper.GetClientHandler()) { Timeout = timeout };
        }

        /// <summary>
        /// A header every request of this client carries.
        /// </summary>
        public void AddDefaultHeader(string name, string value)
        {
            _client.DefaultRequestHeaders.Add(name, value);
        }

        public async Task<HttpResponseMessage> SendAsync(HttpMethod method, Uri uri, IHeaderEncryptionStrategy encryption, Stream body, string contentType)
        {
            var request = new HttpRequestMessage(method, uri);
            await encryption.PrepareAsync(request, body, contentType);
            return await _client.SendAsync(request);
        }

        public void Dispose()
        {
            _client.Dispose();
        }
    }
}
