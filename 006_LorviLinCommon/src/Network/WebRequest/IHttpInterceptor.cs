using System.Net.Http;
using System.Threading.Tasks;

namespace LorviLin.Common.Network.WebRequest
{
    /// <summary>
    /// Takes part in each request an HttpClientWrapper sends: once on its handler, then on each message.
    /// </summary>
    public interface IHttpInterceptor
    {
        Task ConfigureClientHandlerAsync(HttpClientHandler handler);
        Task OnBeforeRequestSentAsync(HttpRequestMessage message);
    }
}
