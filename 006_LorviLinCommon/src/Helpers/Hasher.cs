using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace LorviLin.Common.Helpers
{
    public static class Hasher
    {
        /// <summary>
        /// The MD5 of the text's UTF-8 bytes, in lower-case hexadecimal.
        /// </summary>
        public static string GetMd5(string text)
        {
            using (var md5 = MD5.Create())
            {
                return string.Concat(md5.ComputeHash(Encoding.UTF8.GetBytes(text)).Select(b => b.ToString("x2")));
            }
        }
    }
}
