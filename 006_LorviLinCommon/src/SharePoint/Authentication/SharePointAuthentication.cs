using System.Threading.Tasks;
using LorviLin.Common.Authentication;
using LorviLin.Common.Enums;
using LorviLin.Common.Helpers;
using LorviLin.Common.SharePoint.DocumentLibrary;

namespace LorviLin.Common.SharePoint.Authentication
{
    /// <summary>
    /// Signs a context in: on premises with the Windows user's credentials, online with an MSAL token
    /// for the site's host, asking the user only when canInteract allows it.
    /// </summary>
    public class SharePointAuthentication
    {
        private const string TokenCacheFileName = "SharePointToken.bin3";
        private readonly SharePointContextWrapper _context;
        private readonly ActiveDirectoryAppConfig _appConfig;
        private readonly bool _canInteract;

        public SharePointAuthentication(SharePointContextWrapper context, ActiveDirectoryAppConfig appConfig, bool canInteract)
        {
            _context = context;
            _appConfig = appConfig;
            _canInteract = canInteract;
        }

        public void AuthenticateContext()
        {
            if (_context.ShouldUseDefaultNetworkCredentialsForAuthentication)
            {
                _context.UpdateContextWithDefaultNetworkCredentials();
                return;
            }
            var options = _canInteract ? TokenOptions.CanInteract : TokenOptions.TryCacheOrThrow;
            var token = AsyncHelper.RunAsyncMethodOnThreadpoolAndGetResult(() =>
                CreateAuthenticator(_appConfig, _context.RootUrl).GetMultiTenantAuthenticationTokenOrNothingAsync(
                    new[] { _context.RootUrl + "/.default" }, t => !string.IsNullOrEmpty(t), options));
            _context.UpdateContext(token, _appConfig.ApplicationId);
        }

        public static Task DeleteAllMsalTokensAsync(ActiveDirectoryAppConfig appConfig)
        {
            return AzureAuthenticationMsal.RemoveStoredTokensAsync(appConfig.Tenant, appConfig.ApplicationId, appConfig.RedirectUri, TokenCacheFileName);
        }

        private static AzureAuthenticationMsal CreateAuthenticator(ActiveDirectoryAppConfig appConfig, string connectionIdentifier)
        {
            return new AzureAuthenticationMsal(TokenCacheFileName, appConfig.Tenant, appConfig.ApplicationId, appConfig.RedirectUri, connectionIdentifier);
        }
    }
}
