/*
 * Runs the OAuth 2.0 authorization-code flow with PKCE in an embedded login browser and caches the
 * token. RefreshTokenAsync builds a fresh BrowserHelper, then, under a one-slot semaphore,
 * requests a grant only when no token is held or it expires within one minute. A grant resets the
 * PKCE values, opens the authorization URL with a random state, waits for the redirect, and checks
 * state and code. It then trades the code for a token at the token endpoint; a closed login window
 * leaves the token null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Security.Authentication;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json;
using System.Web;
using System.Drawing;

namespace LorviLin.Common.Authentication
{
    /// <summary>
    /// OAuth implementation according to https://datatracker.ietf.org/doc/html/rfc6749
    /// </summary>
    public sealed class OAuth2Service: IDisposable
    {
        private bool _disposed;
        private static readonly Size LoginBrowserSize = new Size(800, 600);
        /// <summary>
        /// RefreshTokenAsync replaces a token once it is within this margin of expiry, while
        /// IsTokenValid ignores the margin, so a token 30 seconds from expiry still reads as valid
        /// there.
        /// </summary>
        private static readonly TimeSpan ValidityMargin = TimeSpan.FromMinutes(1);
        /// <summary>
        /// Allows one refresh at a time; a caller queued behind it re-checks the token and skips
        /// the login if the first caller already stored a fresh one.
        /// </summary>
        private readonly SemaphoreSlim _lock = new SemaphoreSlim(1, 1);
        /// <summary>
        /// Replaced on every refresh, because each BrowserHelper completes its result only once and
        /// a reused one would hand back its earlier redirect.
        /// </summary>
        private BrowserHelper _loginBrowser;
        private readonly HttpClient _httpClient = new HttpClient();
        private readonly Uri _authorizationEndpoint;
        private readonly Uri _redirectionEndpoint;
        private readonly Uri _tokenEndpoint;
        private readonly string _clientIdentifier;
        private readonly ICollection<string> _scopes;
        private readonly PKCEHelper _pkceHelper;
        private OAuth2Token _token;


        public string AccessToken => _token?.AccessToken;
        public bool IsTokenValid => _token != null && _token.Expiration > DateTime.UtcNow;

        public OAuth2Service(Uri authorizationEndpoint, string clientIdentifier, Uri redirectionEndpoint,
            Uri tokenEndpoint, PKCEHelper pkceHelper, params string[] scopes)
            : this(authorizationEndpoint, clientIdentifier, redirectionEndpoint, tokenEndpoint, scopes.ToList(), pkceHelper)
        {
        }

        private OAuth2Service(Uri authorizationEndpoint, string clientIdentifier, Uri redirectionEndpoint,
            Uri tokenEndpoint, ICollection<string> scopes, PKCEHelper pkceHelper)
        {
            _disposed = false;
            _authorizationEndpoint = authorizationEndpoint;
            _redirectionEndpoint = redirectionEndpoint;
            _tokenEndpoint = tokenEndpoint;
            _clientIdentifier = clientIdentifier;
            _scopes = scopes;
            _pkceHelper = pkceHelper;
            _token = null;
        }

        public void Dispose()
        {
            if (!_disposed)
            {
                _lock.Dispose();
                _httpClient.Dispose();
                _loginBrowser?.Dispose();
                _disposed = true;
            }
        }

        public async Task RefreshTokenAsync()
        {
            // infinite timeout
            var timeout = TimeSpan.FromMilliseconds(-1);
            // A timeout of -1 ms makes the lock wait without limit, and this token source is never
            // cancelled, so the call waits until the running refresh ends.
            using (var tokenSource = new CancellationTokenSource())
            {
                if (_loginBrowser != null)
                {
                    _loginBrowser.Dispose();
                }

                _loginBrowser = new BrowserHelper(Language.Messages.Authentication.AuthenticationTitle, LoginBrowserSize);
                await RefreshTokenAsync(timeout, tokenSource.Token);
            }
        }

        private async Task RefreshTokenAsync(TimeSpan timeout, CancellationToken cancellationToken)
        {
            if (!await _lock.WaitAsync(timeout, cancellationToken))
            {
                return;
            }

            try
            {
                // Example: for a token expiring at 13:00 UTC, a call at 12:58:30 keeps it and a
                // call at 12:59:30 starts a new grant. A null grant result is stored as well.
                if (_token == null || _token.Expiration < DateTime.UtcNow + ValidityMargin)
                {
                    _token = await GetAuthorizationGrantAsync();
                }
            }
            finally
            {
                _lock.Release();
            }
        }

        private async Task<OAuth2Token> GetAuthorizationGrantAsync()
        {
            // Fresh random state per grant; the redirect must echo it back exactly or the response
            // is rejected.
            var state = Guid.NewGuid().ToString();

            // New verifier and challenge for each grant, so the challenge sent in the
            // authorization URL matches the verifier later sent to the token endpoint.
            _pkceHelper.Reset();

            var redirectedTo =
                await _loginBrowser.NavigateAndWaitForRedirectAsync(
                    BuildAuthorizationRequestURI(state),
                    _redirectionEndpoint);

            if (redirectedTo == null)
            {
                // The user closed the browser window without authenticating: abort
                return null;
            }

            var (returnedState, code) = GetAuthorizationResponse(redirectedTo);

            if(string.IsNullOrEmpty(returnedState) || returnedState != state)
            {
                throw new AuthenticationBadElementsException("Failed to verify CRSF state.");
            }

            if (code == null)
            {
                // Fully qualified to raise the framework exception rather than the same-named
                // class in this namespace.
                throw new System.Security.Authentication.AuthenticationException("Failed to retrieve authorization code.");
            }

            return await GetTokenFromCodeAsync(code);
        }

        /// <summary>
        /// Reads state and code from the fragment when there is one, otherwise from the query; the
        /// leading '#' or '?' is cut off first, so the redirect must carry one of the two.
        /// </summary>
        private static (string, string) GetAuthorizationResponse(Uri redirectedTo)
        {
            var fragment = redirectedTo.Fragment;
            var queryParams = fragment != string.Empty
                ? HttpUtility.ParseQueryString(fragment.Substring(1))
                : HttpUtility.ParseQueryString(redirectedTo.Query.Substring(1));
            return (queryParams.Get("state"), queryParams.Get("code"));
        }

        private Uri BuildAuthorizationRequestURI(string state)
        {
            var queryString = HttpUtility.ParseQueryString(string.Empty);

            queryString.Add("response_type", "code");
            queryString.Add("client_id", _clientIdentifier);
            queryString.Add("redirect_uri", _redirectionEndpoint.AbsoluteUri);
            queryString.Add("scope", string.Join(" ", _scopes));
            queryString.Add("state", state);
            queryString.Add("code_challenge", _pkceHelper.CodeChallenge);
            queryString.Add("code_challenge_method", "S256");

            var url = new UriBuilder(_authorizationEndpoint)
            {
                Query = queryString.ToString()
            };

            return url.Uri;
        }

        /// <summary>
        /// Forces TLS 1.2 process-wide, then posts the code and PKCE verifier as form data; a
        /// non-success status throws with the response body, otherwise the JSON body becomes an
        /// OAuth2Token.
        /// </summary>
        private async Task<OAuth2Token> GetTokenFromCodeAsync(string authorizationCode)
        {
            // needed for token refresh
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

            // compose the token request
            using (var request = new HttpRequestMessage(HttpMethod.Post, _tokenEndpoint))
            {
                var content = new Dictionary<string, string>
                {
                    {"code", authorizationCode},
                    {"redirect_uri", _redirectionEndpoint.OriginalString},
                    {"grant_type", "authorization_code"},
                    {"client_id", _clientIdentifier},
                    {"code_verifier", _pkceHelper.CodeVerifier}
                };
                request.Content = new FormUrlEncodedContent(content);

                // make the request
                using (var response = await _httpClient.SendAsync(request))
                {
                    var json = await response.Content.ReadAsStringAsync();
                    if (!response.IsSuccessStatusCode)
                    {
                        throw new HttpRequestException($"Request to {_tokenEndpoint} failed with status {response.StatusCode}, content = {json}");
                    }

                    // Expiry counts from the server's Date header when it is present, otherwise
                    // from the local UTC time.
                    var responseDate = response.Headers?.Date?.DateTime ?? DateTime.UtcNow; // should never default (spec requires the header)
                    return new OAuth2Token(JsonConvert.DeserializeObject<OAuth2SuccessfulResponseDTO>(json), responseDate);
                }
            }
        }
    }
}
