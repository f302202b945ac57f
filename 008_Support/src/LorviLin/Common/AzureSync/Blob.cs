/*
 * Wraps one library file, named by a relative path, and moves it between a local root folder and a
 * blob container. Create and Update upload the local file, CreateLocal and UpdateLocal download it
 * over the container's URL, and Delete removes the remote copy. Each pair differs only in the
 * console message it prints. Every local path goes through GetLocalPath, which resolves the
 * relative path under the root and rejects any result outside it.
 */
using System;
using System.IO;


namespace LorviLin.Common.AzureSync
{
    public class Blob
    {
        /// <summary>
        /// The blob name for upload and delete, and the suffix joined to ContainerPath for
        /// download.
        /// </summary>
        public readonly string RelativePath;
        private readonly IIndexedBlobContainerWrapper _blobContainer;

        public Blob(string relativePath, IIndexedBlobContainerWrapper blobContainer)
        {
            RelativePath = relativePath;
            _blobContainer = blobContainer;
        }
        #region DistantActions

        public void Create(string localRootPath)
        {
            Console.WriteLine("CreateDistant - Create Blob " + RelativePath);
            UploadFromFile(localRootPath);
        }

        public void Update(string localRootPath)
        {
            Console.WriteLine("UpdateDistant - Updating Blob " + RelativePath);
            UploadFromFile(localRootPath);
        }
        #endregion

        #region LocalActions

        private void UploadFromFile(string localRootPath)
        {
            // The file stream is closed as soon as UploadFromStream returns.
            using (var fileStream = File.OpenRead(GetLocalPath(localRootPath)))
            {
                _blobContainer.UploadFromStream(fileStream, RelativePath);
            }
        }

        public void CreateLocal(string localRootPath)
        {
            Console.WriteLine("CreateLocal - Downloading Blob " + RelativePath);
            Download(localRootPath);
        }

        public void UpdateLocal(string localRootPath)
        {
            Console.WriteLine("UpdateLocal - Downloading Blob " + RelativePath);
            Download(localRootPath);
        }

        private void Download(string localRootPath)
        {
            var fileName = Path.GetFileName(RelativePath);
            var localPath = GetLocalPath(localRootPath);
            Directory.CreateDirectory(localPath.Replace(fileName, ""));

            var distantURL = Path.Combine(_blobContainer.ContainerPath, RelativePath);
            var downloader = new WebDownloading();
            downloader.DownloadFile(new Uri(distantURL), localPath);
        }

        private string GetLocalPath(string localRootPath)
        {
            // A null or empty root means the working directory; GetFullPath also resolves '..'
            // segments, so the check below compares real locations.
            var root = Path.GetFullPath(string.IsNullOrEmpty(localRootPath) ? "." : localRootPath);
            var fullPath = Path.GetFullPath(Path.Combine(root, RelativePath));
            var rootWithSeparator = root.EndsWith(Path.DirectorySeparatorChar.ToString()) ? root : root + Path.DirectorySeparatorChar;
            // Example: root C:\lib with RelativePath ../x.txt resolves to C:\x.txt and throws; the
            // added separator keeps C:\library\x.txt from passing as inside C:\lib. Case is
            // ignored.
            if (!fullPath.StartsWith(rootWithSeparator, StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidOperationException("Blob path is outside of the local library: " + RelativePath);
            }
            return fullPath;
        }
        #endregion

        #region CommonSyncActions

        public void Delete()
        {
            _blobContainer.DeleteIfExists(RelativePath);
        }
        #endregion
    }
}
