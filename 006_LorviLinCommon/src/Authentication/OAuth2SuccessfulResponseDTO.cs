/*
 * JSON shape of a successful token response; property names match the wire fields, and expires_in
 * is the lifetime in seconds.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.Authentication
{
    [Serializable]
    [SerializedIn("OAuth2 exchanges", Method.JSON, "")]
    public class OAuth2SuccessfulResponseDTO
    {
        public string access_token { get; set; }
        public string token_type { get; set; }
        public long expires_in { get; set; }
        public string refresh_token { get; set; }
    }
}
