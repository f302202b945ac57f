/*
 * Serializable JSON form of the Active Directory app settings: tenant, application id and redirect
 * URI, set through the constructor or the property setters.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.Authentication
{
    /// <summary>
    /// Represents the app configuration for Active Directory
    /// </summary>
    [Serializable]
    [SerializedIn("Server side settings", Method.JSON, "")]
    public class ActiveDirectoryAppConfigDto
    {
        public string Tenant { get; set; }
        public string ApplicationId { get; set; }
        public string RedirectUri { get; set; }

        public ActiveDirectoryAppConfigDto(string tenant, string applicationId, string redirecUri)
        {
            Tenant = tenant;
            ApplicationId = applicationId;
            RedirectUri = redirecUri;
        }

        /// <summary>
        /// Builds the runtime ActiveDirectoryAppConfig from the current property values, passed in
        /// tenant, application id, redirect URI order.
        /// </summary>
        public ActiveDirectoryAppConfig Convert() => new ActiveDirectoryAppConfig(Tenant, ApplicationId, RedirectUri);
    }
}
