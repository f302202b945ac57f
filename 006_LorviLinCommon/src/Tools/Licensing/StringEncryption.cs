using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using LorviLin.Common.Logging;

namespace Tools.Licensing
{
    public static class StringEncryption<T> where T : SymmetricAlgorithm, new()
    {
        public static string Encrypt(string data)
        {
            return InnerStringEncryption<T>.Encrypt(data);
        }

        public static string Decrypt(string encrypted)
        {
            return InnerStringEncryption<T>.Decrypt(encrypted);
        }
    }

    /// <remarks>
    /// Inspired by https://stackoverflow.com/a/17129790.
    /// </remarks>
    internal static class InnerStringEncryption<T> where T : SymmetricAlgorithm, new()
    {
        private static readonly T EncryptionAlgorithm = new T();

        static InnerStringEncryption()
        {
            try
            {
                // It is normally not recommended to hard-code such data, but we'll never be able to
                // transmit a password without encrypting it, so this is unfortunately our only way
                // to encode confidental information without giving anyone knowledge to set up such
                // an heavy infrastructure as RSA
                // Furthermore, these should only be used in licensing, so it is not very important.
                EncryptionAlgorithm.Key = TruncateOrPad(Convert.FromBase64String("ENCRYPTIONKEYPLACEHOLDER"), EncryptionAlgorithm.Key.Length);
                EncryptionAlgorithm.IV = TruncateOrPad(Convert.FromBase64String("IVPLACEHOLDER000"), EncryptionAlgorithm.IV.Length);
            }
            catch (Exception exception)
            {
                Log.Error("Could not initialize encryption", exception);
            }
        }

        private static byte[] TruncateOrPad(byte[] input, int length)
        {
            var corrected = new byte[length];
            Array.Copy(input, corrected, Math.Min(length, input.Length));
            return corrected;
        }

        // Swaps out characters that are invalid in URI as part of a query string,
        // thus allows to be sent without erroring out. 
        private static string Base64ToBase64Url(string value)
        {
            value = value.Replace("+", "-");
            return value.Replace("/", "_");
        }

        // Swaps in characters that are invalid in URI as part of a query string.
        private static string Base64UrlToBase64(string value)
        {
            value = value.Replace("-", "+");
            return value.Replace("_", "/");
        }

        internal static string Encrypt(string data)
        {
            var byteArray = Encoding.Unicode.GetBytes(data);

            using (var memoryStream = new MemoryStream())
            {
                using (var cryptoStream = new CryptoStream(memoryStream, EncryptionAlgorithm.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    cryptoStream.Write(byteArray, 0, byteArray.Length);
                    cryptoStream.FlushFinalBlock();
                    return Base64ToBase64Url(Convert.ToBase64String(memoryStream.ToArray()));
                }
            }
        }

        internal static string Decrypt(string encrypted)
        {
            if (encrypted == null)
            {
                return null;
            }

            var byteArray = Convert.FromBase64String(Base64UrlToBase64(encrypted));

            using (var memoryStream = new MemoryStream())
            {
                using (var cryptoStream = new CryptoStream(memoryStream, EncryptionAlgorithm.CreateDecryptor(), CryptoStreamMode.Write))
                {
                    cryptoStream.Write(byteArray, 0, byteArray.Length);
                    cryptoStream.FlushFinalBlock();
                    return Encoding.Unicode.GetString(memoryStream.ToArray());
                }
            }
        }
    }
}
