/*
 * Decodes a byte array into a Bitmap read through a memory stream; a null array returns null
 * instead of an image.
 */
namespace LorviLin.Common.Extensions
{
    using System.Drawing;
    using System.IO;

    public static class ByteArrayExtensions
    {
        public static Image ToBitmapImage(this byte[] byteArray)
        {
            if (byteArray == null)
            {
                return null;
            }

            using var memoryStream = new MemoryStream(byteArray);
            return new Bitmap(memoryStream);
        }
   }
}
