/*
 * Adds a bearer token, obtained through MSAL for one fixed user, to outgoing HTTP requests. The
 * stored password is decrypted once at construction. Before each request a token is taken silently
 * for a cached account or, when none exists, by username and password.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Microsoft.Identity.Client;
using Tools.Licensing;
using LorviLin.Common.Helpers;
using LorviLin.Common.Network.WebRequest;

namespace LorviLin.Common.Authentication
{
    public class AzureUserImpersonation : HttpInterceptor, IAuthenticator
    {
        internal readonly string Username;
        internal readonly string[] Scopes;
        private readonly string _password;
        private readonly IPublicClientApplication _clientApplication;

        public AzureUserImpersonation(string authority, string clientId, string baseUrl, string username, string password)
        {
            Username = username;
            // There is a single scope: the base URL joined with "user_impersonation" by
            // PathHelper.Combine.
            Scopes = new[] { PathHelper.Combine(baseUrl, "user_impersonation") };
            _password = DecodePassword(password);
            _clientApplication = PublicClientApplicationBuilder.Create(clientId)
                .WithAuthority(authority)
                .Build();
        }

        private static string DecodePassword(string password)
        {
            // The decrypted characters are concatenated into one string that stays in this
            // instance for its lifetime.
            return DecryptString(password).Aggregate("", (current, c) => current + c.ToString());
        }

        private static IEnumerable<char> DecryptString(string password)
        {
            return StringEncryption<AesManaged>.Decrypt(password);
        }

        public override async Task OnBeforeRequestSentAsync(HttpRequestMessage message)
        {
            await base.OnBeforeRequestSentAsync(message);
            var headers = message.Headers;
            // A token is fetched for every request; MSAL exceptions are not caught here and
            // propagate to the sender.
            var token = await GetTokenAsync();
            headers.Authorization = new AuthenticationHeaderValue("Bearer", token);
        }

        private async Task<string> GetTokenAsync()
        {
            var accounts = new List<IAccount>(await _clientApplication.GetAccountsAsync());

            // No token cache serialization is set up, so accounts come only from this app's
            // in-memory cache, which is empty until the first password sign-in.
            if (accounts.Any())
            {
                var result = await _clientApplication.AcquireTokenSilent(Scopes, accounts.FirstOrDefault()).ExecuteAsync();
                return result.AccessToken;
            }

            var resultUser = await _clientApplication.AcquireTokenByUsernamePassword(Scopes, Username, _password)
                .ExecuteAsync();
            return resultUser.AccessToken;
        }
    }
}
