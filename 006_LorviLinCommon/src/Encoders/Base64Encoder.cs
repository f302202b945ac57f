using System;

namespace LorviLin.Common.Encoders
{
    public static class Base64Encoder
    {
        /// <summary>
        /// Base64 for URLs (RFC 4648 §5): '-' and '_' instead of '+' and '/', no padding.
        /// </summary>
        public static string UrlSafeEncode(byte[] bytes)
        {
            return Convert.ToBase64String(bytes).TrimEnd('=').Replace('+', '-').Replace('/', '_');
        }
    }
}
