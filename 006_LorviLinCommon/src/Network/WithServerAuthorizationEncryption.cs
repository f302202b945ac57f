using System.IO;
using System.Net.Http;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Tools.Licensing;

namespace LorviLin.Common.Network
{
    /// <summary>
    /// Adds to another encoding the X-Server-Authorization header: the user's identification, as
    /// JSON encrypted with the shared key of StringEncryption.
    /// </summary>
    public class WithServerAuthorizationEncryption : IHeaderEncryptionStrategy
    {
        public const string HeaderName = "X-Server-Authorization";
        private readonly IHeaderEncryptionStrategy _inner;
        private readonly UserIdentificationInfoDTO _userIdentification;

        public WithServerAuthorizationEncryption(IHeaderEncryptionStrategy inner, UserIdentificationInfoDTO userIdentification)
        {
            _inner = inner;
            _userIdentification = userIdentification;
        }

        public async Task PrepareAsync(HttpRequestMessage request, Stream body, string contentType)
        {
            await _inner.PrepareAsync(request, body, contentType);
            request.Headers.Add(HeaderName, StringEncryption<AesManaged>.Encrypt(JsonConvert.SerializeObject(_userIdentification)));
        }
    }
}
