/*
 * Generates PKCE values: Reset draws a new 64-character random verifier and derives the challenge
 * as its SHA-256 hash in unpadded URL-safe Base64. Both properties stay null until Reset is first
 * called.
 */
using System.Security.Cryptography;
using System.Text;
using LorviLin.Common.Encoders;

namespace LorviLin.Common.Authentication
{
    public class PKCEHelper
    {
        private const int CodeVerifierLength = 64;
        private readonly SHA256 _sha256 = new SHA256Managed();

        public string CodeChallenge { get; private set; }
        public string CodeVerifier { get; private set; }

        public void Reset()
        {
            CodeVerifier = GetCodeVerifier();
            CodeChallenge = GetHash(CodeVerifier);
        }

        private static string GetCodeVerifier()
        {
            // Sixty-six unreserved characters; each random byte picks one by its remainder.
            var chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-._~";
            var validLength = chars.Length;

            using (var rng = new RNGCryptoServiceProvider())
            {
                var buffer = new byte[1];

                var stringBuilder = new StringBuilder();
                for (var i = 0; i < CodeVerifierLength; i++)
                {
                    rng.GetBytes(buffer);
                    stringBuilder.Append(chars[buffer[0] % validLength]);
                }

                return stringBuilder.ToString();
            }
        }

        private string GetHash(string codeVerifier)
        {
            var bytes = Encoding.ASCII.GetBytes(codeVerifier);
            // The 32-byte digest encodes to 44 Base64 characters ending in one '=', which is
            // trimmed here to leave 43.
            return Base64Encoder.UrlSafeEncode(_sha256.ComputeHash(bytes))
                .TrimEnd('=');
        }
    }
}
