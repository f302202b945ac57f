/*
 * Token built from a token response; its expiry is the given response time plus expires_in
 * seconds, e.g. 10:00 plus 1800 gives 10:30.
 */
using System;

namespace LorviLin.Common.Authentication
{
    public class OAuth2Token
    {
        public string AccessToken { get; private set; }
        public string Type { get; private set; }
        public DateTime Expiration { get; private set; }
        public string RefreshToken { get; private set; }

        public OAuth2Token(OAuth2SuccessfulResponseDTO dto, DateTime dateTime)
        {
            AccessToken = dto.access_token;
            Type = dto.token_type;
            Expiration = dateTime + TimeSpan.FromSeconds(dto.expires_in);
            RefreshToken = dto.refresh_token;
        }
    }
}
