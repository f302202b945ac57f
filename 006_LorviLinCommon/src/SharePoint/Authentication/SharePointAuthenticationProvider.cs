using LorviLin.Common.Authentication;
using LorviLin.Common.SharePoint.DocumentLibrary;

namespace LorviLin.Common.SharePoint.Authentication
{
    /// <summary>
    /// Signs a context in again when its requests fail; with delayUserInteractionAuth the user is not asked then.
    /// </summary>
    public class SharePointAuthenticationProvider
    {
        private readonly ActiveDirectoryAppConfig _appConfig;
        private readonly bool _delayUserInteractionAuth;

        public SharePointAuthenticationProvider(ActiveDirectoryAppConfig appConfig, bool delayUserInteractionAuth)
        {
            _appConfig = appConfig;
            _delayUserInteractionAuth = delayUserInteractionAuth;
        }

        public void AuthenticateContext(SharePointContextWrapper context)
        {
            new SharePointAuthentication(context, _appConfig, !_delayUserInteractionAuth).AuthenticateContext();
        }
    }
}
