using System.IO;
using System.IO.Compression;
using System.Text;

namespace LorviLin.Common.Helpers
{
    public static class GZip
    {
        /// <summary>
        /// The UTF-8 text that the gzip bytes hold.
        /// </summary>
        public static string Unzip(byte[] gzippedBytes)
        {
            using (var input = new GZipStream(new MemoryStream(gzippedBytes), CompressionMode.Decompress))
            using (var reader = new StreamReader(input, Encoding.UTF8))
            {
                return reader.ReadToEnd();
            }
        }
    }
}
