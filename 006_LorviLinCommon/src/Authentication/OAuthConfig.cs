/*
 * Base holder for an application id and redirect URI, set once through the protected constructor
 * by subclasses.
 */
namespace LorviLin.Common.Authentication
{
    public class OAuthConfig
    {
        public string ApplicationId { get; }
        public string RedirectUri { get; }

        protected OAuthConfig(string applicationId, string redirectUri)
        {
            ApplicationId = applicationId;
            RedirectUri = redirectUri;
        }
    }
}
