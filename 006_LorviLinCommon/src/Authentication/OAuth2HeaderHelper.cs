/*
 * Adds an OAuth2 bearer Authorization header to an HTTP request, first running the service's
 * interactive refresh when its token is missing or expired.
 */
using System.Net.Http.Headers;
using System.Threading.Tasks;

namespace LorviLin.Common.Authentication
{
    public class OAuth2HeaderHelper
    {
        public static async Task AddAuthenticationHeaderAsync(HttpRequestHeaders headers, OAuth2Service oAuth2Service)
        {
            if (!oAuth2Service.IsTokenValid)
            {
                await oAuth2Service.RefreshTokenAsync();
            }

            headers.Add("Authorization", $"Bearer {oAuth2Service.AccessToken}");
        }
    }
}
