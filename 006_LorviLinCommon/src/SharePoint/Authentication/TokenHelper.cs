using System.Runtime.CompilerServices;
using Microsoft.SharePoint.Client;

namespace LorviLin.Common.SharePoint.Authentication
{
    /// <summary>
    /// Creates client contexts and puts the access token and the user agent on each of their requests.
    /// </summary>
    public static class TokenHelper
    {
        private sealed class RequestSettings
        {
            public string AccessToken;
            public string UserAgent;
        }

        private static readonly ConditionalWeakTable<ClientContext, RequestSettings> SettingsByContext = new ConditionalWeakTable<ClientContext, RequestSettings>();

        public static ClientContext GetClientContext(string siteUrl)
        {
            var context = new ClientContext(siteUrl);
            var settings = SettingsByContext.GetOrCreateValue(context);
            context.ExecutingWebRequest += (sender, e) =>
            {
                if (settings.AccessToken != null)
                {
                    e.WebRequestExecutor.RequestHeaders["Authorization"] = "Bearer " + settings.AccessToken;
                }
                if (settings.UserAgent != null)
                {
                    e.WebRequestExecutor.RequestHeaders["User-Agent"] = settings.UserAgent;
                }
            };
            return context;
        }

        /// <summary>
        /// A null token removes the one set before.
        /// </summary>
        public static void UpdateContextWithAccessToken(ClientContext context, string accessToken)
        {
            SettingsByContext.GetOrCreateValue(context).AccessToken = accessToken;
        }

        public static void SetUserAgent(ClientContext context, string appId)
        {
            SettingsByContext.GetOrCreateValue(context).UserAgent = $"NONISV|LorviLin|{appId}";
        }
    }
}
