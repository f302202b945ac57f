using System;
using System.Collections.Specialized;
using System.Drawing;
using System.IdentityModel.Selectors;
using System.Security.Authentication;
using System.Threading.Tasks;
using System.Web;
using LorviLin.Common.Language;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Authentication
{
    /// <summary>
    /// Implicit token flow: the token is read from the redirect URL and cached in memory for each
    /// instance.
    /// </summary>
    public class OAuthService
    {
        private readonly Uri _baseUrl;
        private readonly string _apiKey;
        private readonly Uri _redirectUri;
        private readonly string _organizationId;
        private string _token;
        private DateTime _expires;

        /// <summary>
        /// A cached token counts as stale this many minutes before the server expiry.
        /// </summary>
        private const int TokenRenewalThresholdInMinutes = 10;

        public OAuthService(Uri baseUrl, string apiKey, Uri redirectUri, string organizationId = null)
        {
            _baseUrl = baseUrl;
            _apiKey = apiKey;
            _redirectUri = redirectUri;
            _organizationId = organizationId;
        }

        /// <summary>
        /// Tries to retrieve the oauth token either from cache or renewing the token calling oauth endpoint
        /// </summary>
        /// <returns>The JWT that is required for authenticating with this service</returns>
        /// <exception cref="UserCancellationException">
        /// When user does not finish authentication and closes the window by himself
        /// </exception>
        /// <exception cref="System.Security.Authentication.AuthenticationException">
        /// When there are issues defining tokens with oauth2
        /// </exception>
        public async Task<string> GetTokenAsync()
        {
            // Check if there is a cached token and that is not expired
            if (_token != null && TokenNotExpiredOrNoExpirationDate())
            {
                return _token;
            }

            // If the login throws, the assignment is skipped and the previous token stays cached.
            _token = await GetTokenFromOAuthAsync();
            return _token;
        }

        /// <summary>
        /// Example: with expiry at 12:00, the cached token is reused until 11:50, and then a new
        /// login runs.
        /// </summary>
        private bool TokenNotExpiredOrNoExpirationDate() =>
            // if _expires == default => no expiration date
            _expires == default || DateTime.Now < _expires.AddMinutes(-TokenRenewalThresholdInMinutes);

        /// <summary>
        /// Calls the oauth endpoint to get a new token
        /// </summary>
        private async Task<string> GetTokenFromOAuthAsync()
        {
            // Opens a new login window each time the cache cannot be used.
            var browserHelper = new BrowserHelper(Messages.Authentication.AuthenticationTitle, new Size(800, 600));
            var redirectedTo = await browserHelper.NavigateAndWaitForRedirectAsync(BuildLoginUrl(), _redirectUri);
            if (redirectedTo == null)
            {
                // The user closed the browser window without authenticating: abort
                throw new UserCancellationException("User closed authentication window");
            }

            var queryParams = GetQueryParamsFromUrl(redirectedTo);

            var token = queryParams.Get("access_token");
            var expiresIn = queryParams.Get("expires_in");
            if (token == null)
            {
                throw new System.Security.Authentication.AuthenticationException("Failed to retrieve token");
            }

            if (expiresIn != null)
            {
                // expires_in is in seconds; a non-numeric value makes Convert.ToInt32 throw
                // FormatException.
                _expires = DateTime.Now.AddSeconds(Convert.ToInt32(expiresIn));
            }

            // Only the first four characters are logged, enough to tell tokens apart.
            Log.Info($"Successfully retrieved OAuth token ({token.Substring(0, 4)})");
            return token;
        }

        /// <summary>
        /// Retrieves the query params from the url, parsing fragment (#) or query string (?)
        /// </summary>
        internal static NameValueCollection GetQueryParamsFromUrl(Uri redirectedTo)
        {
            // The fragment is used when present, otherwise the query string; Substring(1) drops
            // the leading # or ?.
            var fragment = redirectedTo.Fragment;
            return fragment != string.Empty
                ? HttpUtility.ParseQueryString(fragment.Substring(1))
                : HttpUtility.ParseQueryString(redirectedTo.Query.Substring(1));
        }

        /// <summary>
        /// Used for building oauth url for login
        /// </summary>
        internal Uri BuildLoginUrl()
        {
            // Any query already on the base URL is replaced by the one built below.
            var url = new UriBuilder(_baseUrl);

            var queryString = HttpUtility.ParseQueryString(string.Empty);
            queryString.Add("response_type", "token");
            queryString.Add("client_id", _apiKey);
            queryString.Add("redirect_uri", _redirectUri.AbsoluteUri);
            if (_organizationId != null)
            {
                queryString.Add("organization_id", _organizationId);
            }

            url.Query = queryString.ToString();

            return url.Uri;
        }
    }
}
