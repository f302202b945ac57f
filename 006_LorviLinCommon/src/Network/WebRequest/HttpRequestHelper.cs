using System;
using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.Network.WebRequest
{
    public static class HttpRequestHelper
    {
        /// <summary>
        /// The base address with the fragments appended as path segments, then the query parameters, escaped.
        /// </summary>
        public static string GetUrl(IEnumerable<KeyValuePair<string, string>> queryParameters, string baseUrl, params string[] fragments)
        {
            var url = PathHelper.CombineWith(baseUrl, fragments);
            var query = (queryParameters ?? Enumerable.Empty<KeyValuePair<string, string>>())
                .Select(p => Uri.EscapeDataString(p.Key) + "=" + Uri.EscapeDataString(p.Value ?? string.Empty))
                .ToList();
            return query.Any() ? url + "?" + string.Join("&", query) : url;
        }
    }
}
