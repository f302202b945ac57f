using System.Collections.Generic;

namespace LorviLin.Common.Network.WebRequest
{
    public static class HttpClientWrapperHelper
    {
        /// <summary>
        /// The wrapper given, or else a new one going through the interceptors.
        /// </summary>
        public static IHttpClientWrapper GetConfiguredClientHandler(IEnumerable<IHttpInterceptor> interceptors, IHttpClientWrapper requestWrapper)
        {
            return requestWrapper ?? new HttpClientWrapper(interceptors);
        }
    }
}
