/*
 * Turns a byte sequence into an uppercase hexadecimal string with two digits per byte, so {10,
 * 255} gives "0AFF" and an empty sequence gives "".
 */
namespace LorviLin.Common.Extensions
{
    using System.Collections.Generic;
    using System.Text;

    public static class ByteEnumerableExtensions
    {
        public static string ToHexRepresentation(this IEnumerable<byte> bytes)
        {
            var result = new StringBuilder();

            foreach (byte b in bytes)
            {
                result.Append(b.ToString("X2"));
            }

            return result.ToString();
        }
    }
}
