/*
 * Sets up the HTTP client handler so that, after the base setup, it sends no default Windows
 * credentials.
 */
using LorviLin.Common.Network.WebRequest;
using System.Net.Http;
using System.Threading.Tasks;

namespace LorviLin.Common.Authentication
{
    public class AnonymousAuthenticator : HttpInterceptor, IAuthenticator
    {
        public override async Task ConfigureClientHandlerAsync(HttpClientHandler handler)
        {
            await base.ConfigureClientHandlerAsync(handler);
            handler.UseDefaultCredentials = false;
        }
    }
}
