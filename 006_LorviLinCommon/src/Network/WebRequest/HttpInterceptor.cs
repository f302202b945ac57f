using System.Net.Http;
using System.Threading.Tasks;

namespace LorviLin.Common.Network.WebRequest
{
    /// <summary>
    /// Base of the interceptors: the handler gets the suite's settings (HttpClientWrapper.ConfigureHandler),
    /// messages are left as they are.
    /// </summary>
    public abstract class HttpInterceptor : IHttpInterceptor
    {
        public virtual Task ConfigureClientHandlerAsync(HttpClientHandler handler)
        {
            HttpClientWrapper.ConfigureHandler(handler);
            return Task.CompletedTask;
        }

        public virtual Task OnBeforeRequestSentAsync(HttpRequestMessage message)
        {
            return Task.CompletedTask;
        }
    }
}
