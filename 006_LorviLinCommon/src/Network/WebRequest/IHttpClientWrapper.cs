using System;
using System.Net.Http;
using System.Threading.Tasks;

namespace LorviLin.Common.Network.WebRequest
{
    public interface IHttpClientWrapper
    {
        string BearerToken { get; set; }
        void SetTimeout(TimeSpan timeout);
        Task<HttpResponseMessage> DoGetRequestAsync(string url);
        Task<string> DoGetRequestAndReadResponseAsync(string url);
        Task<string> DoGetRequestAndReadResponseOrThrowAsync(string url, string contentType);
        Task<HttpResponseMessage> DoPostRequestAsync(string url, HttpContent content);
        Task<HttpResponseMessage> DoPostRequestAsync(string url, string contentType, string content);
        Task<string> DoPostRequestAndReadResponseAsync(string url, string contentType, string content);
        Task<string> DoPostRequestAndReadResponseOrThrowAsync(string url, string contentType, string content);
    }
}
