/*
 * Gets Azure AD access tokens through MSAL for a desktop client. It first tries a silent token for
 * the single cached account and falls back to an interactive prompt. The MSAL public client app is
 * built lazily on first use, targets the public or China cloud, sends its HTTP through
 * HttpClientWrapper's handler and is bound to a file-backed token cache via TokenCacheHelper. A
 * static set of connection identifiers, shared by every instance, records which connections have
 * already prompted, so later silent failures on them throw instead of prompting again. Stored
 * tokens can be cleared through an instance or through a static entry point.
 */
using Microsoft.Identity.Client;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Authentication.Cache;
using LorviLin.Common.Enums;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.Common.Network.WebRequest;

namespace LorviLin.Common.Authentication
{
    // Inspired by following example: https://github.com/Azure-Samples/ms-identity-dotnet-desktop-tutorial/tree/master/1-Calling-MSGraph/1-3-MSAL-NET-TokenCache
    public class AzureAuthenticationMsal
    {
        /// <summary>
        /// Each call to GetHttpClient gives MSAL a new HttpClient built over whatever handler
        /// HttpClientWrapper.GetClientHandler returns, so MSAL's own HTTP traffic goes through that
        /// handler.
        /// </summary>
        private class ProxyHttpClientFactory : IMsalHttpClientFactory
        {
            public HttpClient GetHttpClient()
            {
                return new HttpClient(HttpClientWrapper.GetClientHandler());
            }
        }
        /// <summary>
        /// Tenant value that selects multi-tenant mode; only this exact, case-sensitive string
        /// turns on authority validation in BuildClientApp.
        /// </summary>
        private const string DefaultTenantCategory = "common";
        private readonly TokenCacheHelper _tokenCacheHelper;
        private readonly string _connectionIdentifier;
        private readonly bool _isForChineseAzure;
        // Cache already prompted tenants to disable prompting twice on the same tenant.
        // This may happen when several requests are launched at the same moment, eg. when transferring big PowerPoint to Asset Repository.
        private static readonly HashSet<string> AlreadyPromptedTenants = new HashSet<string>(StringComparer.InvariantCulture);

        // Making this lazy allows us to have centralized Logging (error and success) for when the IPublicClientApplication might fail,
        // by wrapping this instance creation in a Task that stays constantly in memory.
        private readonly Lazy<IPublicClientApplication> _clientAppLazy;
        /// <summary>
        /// The first read builds the client app. With Lazy's default thread-safe mode, concurrent
        /// first reads build it once, and an exception thrown while building is cached and rethrown
        /// on every later read.
        /// </summary>
        private IPublicClientApplication ClientApp => _clientAppLazy.Value;

        public AzureAuthenticationMsal(string tokenCacheFileName, string tenant, string clientId, string redirectUri,
            string connectionIdentifier, bool isForChineseAzure = false)
        {
            _connectionIdentifier = connectionIdentifier;
            _isForChineseAzure = isForChineseAzure;
            Log.Info($"MSAL - App ID: {clientId}, Redirect URI: {redirectUri}, Tenant: {tenant}");
            _tokenCacheHelper = new TokenCacheHelper(tokenCacheFileName);
            // Nothing MSAL-related runs here; the tenant, client ID and redirect URI are captured
            // by the lambda and used only when ClientApp is first read.
            _clientAppLazy = new Lazy<IPublicClientApplication>(() => BuildClientApp(tenant, clientId, redirectUri, _tokenCacheHelper));
        }

        private IPublicClientApplication BuildClientApp(string tenant, string clientId, string redirectUri, TokenCacheHelper tokenCacheHelper)
        {
            // Example: tenant "common" gives validateAuthority true, while a specific tenant ID or
            // domain gives false.
            bool isMultiTenant = tenant == DefaultTenantCategory;
            var instance = _isForChineseAzure ? AzureCloudInstance.AzureChina : AzureCloudInstance.AzurePublic;
            var clientApp = PublicClientApplicationBuilder
                .Create(clientId)
                .WithAuthority(instance, tenant, validateAuthority: isMultiTenant)
                .WithRedirectUri(redirectUri)
                .WithHttpClientFactory(new ProxyHttpClientFactory())
                .Build();
            // Serialization is attached before the app is returned, so every reader of ClientApp
            // sees a cache bound to the token cache file.
            tokenCacheHelper.EnableSerialization(clientApp.UserTokenCache);
            return clientApp;
        }

        /// <summary>
        /// Returns an access token, or null if the interactive result is null. It throws
        /// SilentAuthenticationException when the silent attempt fails and prompting is not
        /// allowed, and it rethrows MsalException as AuthenticationException carrying the MSAL
        /// error code.
        /// </summary>
        public async Task<string> GetMultiTenantAuthenticationTokenAsync(string[] scopes,
            Func<string, bool> isAuthenticationSuccessful, IntPtr? wpfWindow, TokenOptions options)
        {
            try
            {
                var canInteract = options.HasFlag(TokenOptions.CanInteract);
                var forceRefresh = options.HasFlag(TokenOptions.ForceRefresh);
                var displayAccountSelector = options.HasFlag(TokenOptions.DisplayAccountSelector);

                // Cannot request silent authentication without account in displayAccountSelector mode, since we need to ask the user which account to use.
                if (!displayAccountSelector)
                {
                    // Null here means either no single cached account or a silent failure, both
                    // already logged. A non-null result still counts as a failure when the
                    // caller's predicate rejects its token.
                    var authenticationResult = await TryAuthenticateSilentlyWithDefaultAccountAsync(scopes, forceRefresh);
                    if (authenticationResult != null && isAuthenticationSuccessful(authenticationResult.AccessToken))
                    {
                        return authenticationResult.AccessToken;
                    }

                    // Worked case: with options = CanInteract, a failed silent attempt and this
                    // connection identifier already in the prompted set, the method throws;
                    // without CanInteract it throws regardless.
                    if (CannotPromptUser(canInteract, _connectionIdentifier))
                    {
                        Log.Info($"MSAL: cannot prompt user (can interact: {canInteract}).");
                        throw new SilentAuthenticationException();
                    }
                }

                // Reached after a rejected silent attempt, or directly in account-selector mode,
                // where CanInteract is not consulted; the first cached account is removed before
                // the prompt.
                await RemoveStoredTokensAsync();
                var interactiveResult = await AuthenticateInteractivelyAsync(scopes, wpfWindow,
                    displayAccountSelector ? Prompt.SelectAccount : Prompt.NoPrompt);
                return interactiveResult?.AccessToken;
            }
            catch (MsalException tokenAcquisitionException)
            {
                throw new AuthenticationException(tokenAcquisitionException.Message,
                    tokenAcquisitionException.ErrorCode);
            }
        }

        /// <summary>
        /// Runs the same flow with no parent window. Every failure, including the no-prompt case,
        /// is logged and turned into null, so callers see only a token or null.
        /// </summary>
        [DebuggerNonUserCode]
        public async Task<string> GetMultiTenantAuthenticationTokenOrNothingAsync(string[] scopes,
            Func<string, bool> isAuthenticationSuccessful, TokenOptions options)
        {
            try
            {
                return await GetMultiTenantAuthenticationTokenAsync(scopes, isAuthenticationSuccessful, null, options);
            }
            catch (SilentAuthenticationException cantPromptException)
            {
                Log.Warning(cantPromptException.Message);
                return null;
            }
            catch (Exception e)
            {
                Log.Fatal("Could not retrieve Authentication token", e);
                return null;
            }
        }

        private async Task<AuthenticationResult> TryAuthenticateSilentlyWithDefaultAccountAsync(IEnumerable<string> scopes, bool forceRefresh)
        {
            var account = await TryGetAccountAsync();
            if (account == null) return null;

            return await TryAuthenticateSilentlyAsync(account, scopes, forceRefresh);
        }

        /// <summary>
        /// True when interaction is disallowed, or when a non-null connection identifier is already
        /// in the shared prompted set; a null identifier never blocks prompting.
        /// </summary>
        private static bool CannotPromptUser(bool canInteract, string connectionIdentifier)
        {
            if (!canInteract) return true;
            return connectionIdentifier != null && AlreadyPromptedTenants.Contains(connectionIdentifier);
        }

        public async Task<UserDescription> GetUserDescriptionAsync()
        {
            // The username is null when no single account is found, and UserDescription receives
            // that null.
            return new UserDescription((await TryGetAccountAsync())?.Username);
        }

        private async Task<IAccount> TryGetAccountAsync()
        {
            try
            {
                // SingleOrDefault returns null for zero accounts and throws for two or more. That
                // throw is caught below, so two cached accounts also yield null and send callers
                // to the interactive path.
                var account = (await ClientApp.GetAccountsAsync()).SingleOrDefault();
                if (account == null) Log.Error("No ClientApp account");
                return account;
            }
            catch (Exception e)
            {
                Log.Error("Could not get ClientApp account", e);
            }

            return null;
        }

        private async Task<AuthenticationResult> TryAuthenticateSilentlyAsync(IAccount account, IEnumerable<string> scopes, bool forceRefresh)
        {
            try
            {
                // ConfigureAwait(false) lets the rest of this method continue on a pool thread
                // rather than the caller's context.
                var authenticationResult = await ClientApp
                    .AcquireTokenSilent(scopes, account)
                    .WithForceRefresh(forceRefresh)
                    .ExecuteAsync()
                    .ConfigureAwait(false);
                Log.Info("Silent authentication succeeded");
                return authenticationResult;
            }
            catch (MsalUiRequiredException)
            {
                Log.Error("Silent authentication failed with MsalUiRequiredException");
                // A UI-required failure means the cached tokens cannot be used silently, so they
                // are cleared before returning null; other failures leave the cache untouched.
                await RemoveStoredTokensAsync();
            }
            catch (Exception e)
            {
                Log.Fatal($"Silent authentication failed ({e.GetType().Name}: {e.Message})");
            }

            return null;
        }

        /// <summary>
        /// Clears tokens without an existing instance by building a throwaway one with an empty
        /// connection identifier. The work is wrapped in RemoveCacheOnFailureAsync of a separate
        /// TokenCacheHelper for the same file.
        /// </summary>
        public static async Task RemoveStoredTokensAsync(string tenant, string appId, string redirectUri, string tokenCacheFileName)
        {
            var tokenCacheHelper = new TokenCacheHelper(tokenCacheFileName);
            await tokenCacheHelper.RemoveCacheOnFailureAsync(async () =>
            {
                var authenticator = new AzureAuthenticationMsal(tokenCacheFileName, tenant, appId, redirectUri, "");
                await RemoveStoredTokensAsync(authenticator.ClientApp);
            });
        }

        public async Task RemoveStoredTokensAsync()
        {
            await _tokenCacheHelper.RemoveCacheOnFailureAsync(async () => await RemoveStoredTokensAsync(ClientApp));
        }

        private static async Task RemoveStoredTokensAsync(IPublicClientApplication clientApp)
        {
            var accounts = await clientApp.GetAccountsAsync();
            // Only the first account is removed; with no accounts, nothing is sent to MSAL.
            if (!accounts.Any()) return;
            await clientApp.RemoveAsync(accounts.FirstOrDefault());
        }

        private async Task<AuthenticationResult> AuthenticateInteractivelyAsync(IEnumerable<string> scopes, IntPtr? wpfParentWindow, Prompt prompt)
        {
            // The identifier is recorded before the prompt runs, and nothing in this class removes
            // it. Even a cancelled or failed prompt therefore blocks later prompts for this
            // connection once silent authentication fails. The lock serializes Add calls from
            // concurrent requests.
            lock (AlreadyPromptedTenants)
            {
                AlreadyPromptedTenants.Add(_connectionIdentifier);
            }
            Log.Info("Prompting user for authentication");
            return await ClientApp.AcquireTokenInteractive(scopes)
                .WithParentActivityOrWindow(wpfParentWindow)
                .WithPrompt(prompt)
                .ExecuteAsync();
        }
    }
}
