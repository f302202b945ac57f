/*
 * Extends the base OAuth configuration with a tenant, which the constructor stores unchanged in a
 * read-only property.
 */
using LorviLin.Common.Authentication.Cache;

namespace LorviLin.Common.Authentication
{
    public class ActiveDirectoryAppConfig : OAuthConfig
    {
        public ActiveDirectoryAppConfig(string tenant, string applicationId, string redirectUri)
            :base(applicationId, redirectUri)
        {
            Tenant = tenant;
        }

        public string Tenant { get; }
    }
}
