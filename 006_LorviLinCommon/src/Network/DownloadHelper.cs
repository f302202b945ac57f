using System;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Config;
using LorviLin.Common.Network.WebRequest;

namespace LorviLin.Common.Network
{
    public static class DownloadHelper
    {
        /// <summary>
        /// Writes the bytes to a new temporary file and gives its path.
        /// </summary>
        public static string WriteBytesToLocalTemporaryFile(byte[] bytes, string extension = "")
        {
            var file = FileSystem.CreateTempFileInfo(extension);
            File.WriteAllBytes(file.FullName, bytes);
            return file.FullName;
        }

        /// <summary>
        /// Downloads the address into a new temporary file, keeping the extension it names, and gives
        /// the file's path; a failing status throws HttpRequestException.
        /// </summary>
        public static async Task<string> DownloadBytesToLocalFileAsync(this string url)
        {
            using (var client = new HttpClient(HttpClientWrapper.GetClientHandler()))
            {
                var bytes = await client.GetByteArrayAsync(url).ConfigureAwait(false);
                return WriteBytesToLocalTemporaryFile(bytes, Path.GetExtension(new Uri(url).AbsolutePath));
            }
        }
    }
}
