using System.Security.Cryptography;
using Newtonsoft.Json;
using Tools.Licensing;

namespace LorviLin.Common.Network.WebRequest
{
    /// <summary>
    /// What the vendor's endpoints exchange in query strings and answers: an object as JSON,
    /// encrypted with the shared key of StringEncryption and written in URL-safe Base64.
    /// </summary>
    public static class WebSerializer
    {
        public static string ToEncryptedBase64Json<T, TAlgorithm>(T value) where TAlgorithm : SymmetricAlgorithm, new()
        {
            return StringEncryption<TAlgorithm>.Encrypt(JsonConvert.SerializeObject(value));
        }

        public static T FromEncryptedBase64Json<T, TAlgorithm>(string encrypted) where TAlgorithm : SymmetricAlgorithm, new()
        {
            return JsonConvert.DeserializeObject<T>(StringEncryption<TAlgorithm>.Decrypt(encrypted));
        }
    }
}
