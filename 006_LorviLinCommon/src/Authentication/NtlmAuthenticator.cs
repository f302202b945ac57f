/*
 * Sets up the HTTP client handler so that, after the base setup, it sends the current Windows
 * user's default credentials.
 */
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Network.WebRequest;

namespace LorviLin.Common.Authentication
{
    public class NtlmAuthenticator : HttpInterceptor, IAuthenticator
    {
        public override async Task ConfigureClientHandlerAsync(HttpClientHandler handler)
        {
            await base.ConfigureClientHandlerAsync(handler);
            handler.UseDefaultCredentials = true;
        }
    }
}
