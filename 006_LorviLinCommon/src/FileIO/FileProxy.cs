/*
 * Turns a path string into a local FileInfo that can be read directly. OneDrive paths are mapped
 * to their user-friendly local path, and other plain paths go through FileSystemPath. http or
 * https URLs are downloaded once into a temp file, which is cached for the lifetime of this proxy.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Config;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.Network.WebRequest;

namespace LorviLin.Common.FileIO
{
    public class FileProxy
    {
        private readonly string _filePath;
        /// <summary>
        /// Stays null until the first URL download; afterwards later calls reuse the same temp file
        /// without downloading again.
        /// </summary>
        private FileInfo _localCopy;

        public FileProxy(string filePath)
        {
            _filePath = filePath;
            _localCopy = null;
        }
        
        public async Task<FileInfo> GetLocalFileAsync()
        {
            if (PathHelper.IsOneDrivePath(_filePath))
                return new FileInfo(_filePath.ToStructuredPath().GetUserFriendlyPath());

            if (PathHelper.IsHttpOrHttps(_filePath))
                return await GetLocalCopyAsync();

            return new FileSystemPath(_filePath).GetFileInfo();
        }

        private async Task<FileInfo> GetLocalCopyAsync()
        {
            if (_localCopy == null)
                _localCopy = await CreateLocalCopyAsync();
            return _localCopy;
        }

        private async Task<FileInfo> CreateLocalCopyAsync()
        {
            FileInfo localCopy = FileSystem.CreateTempFileInfo();
            // The handler comes from HttpClientWrapper so that downloads use its shared client
            // settings.
            using (HttpClient client = new HttpClient(HttpClientWrapper.GetClientHandler()))
            using (FileStream fileStream = new FileStream(localCopy.FullName, FileMode.Create))
                await (await client.GetAsync(_filePath)).Content.CopyToAsync(fileStream);

            return localCopy;
        }
    }
}
