using System;
using System.IO;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Tools.Licensing;

namespace LorviLin.Common.Network
{
    /// <summary>
    /// The body is encrypted with a new AES key; the key and its IV travel in the X-Encryption-Key
    /// header ("key:iv" in Base64), encrypted with the shared key of StringEncryption.
    /// </summary>
    public class AesKeyHeaderEncryption : IHeaderEncryptionStrategy
    {
        public const string HeaderName = "X-Encryption-Key";

        public async Task PrepareAsync(HttpRequestMessage request, Stream body, string contentType)
        {
            using (var aes = new AesManaged())
            {
                request.Headers.Add(HeaderName, StringEncryption<AesManaged>.Encrypt(Convert.ToBase64String(aes.Key) + ":" + Convert.ToBase64String(aes.IV)));
                if (body == null)
                {
                    return;
                }
                var encrypted = new MemoryStream();
                using (var encryptor = aes.CreateEncryptor())
                using (var cryptoStream = new CryptoStream(encrypted, encryptor, CryptoStreamMode.Write))
                {
                    await body.CopyToAsync(cryptoStream);
                }
                request.Content = new ByteArrayContent(encrypted.ToArray());
                request.Content.Headers.ContentType = new MediaTypeHeaderValue(contentType);
            }
        }
    }
}
