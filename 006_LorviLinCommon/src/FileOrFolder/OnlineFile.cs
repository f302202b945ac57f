/*
 * Implements IFile for a file held in online storage. The storage wrapper for the file is looked
 * up on first use and then cached, so Exists is false when storage returned nothing. Members other
 * than Exists and Size use that cached wrapper and assume the file exists. Reading content
 * downloads the file to a temp file and opens it for reading.
 */
using System;
using System.IO;
using LorviLin.Common.Config;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.Common.OnlineFileStorage;

namespace LorviLin.Common.FileOrFolder
{
    public class OnlineFile : OnlineFileOrFolder, IFile
    {
        private readonly Lazy<IOnlineFileWrapper> _lazyFile;

        private IOnlineFileWrapper File => _lazyFile.Value;

        public OnlineFile(IOnlineFileStorageWrapper onlineFileStorage, UrlLikePath relativePath, Action editCallback) :
            base(onlineFileStorage, relativePath, editCallback)
        {
            // The lambda captures RelativePath, so the lookup happens once, on the first access to
            // File.
            _lazyFile = new Lazy<IOnlineFileWrapper>(() => OnlineFileStorage.GetFileOrNothing(RelativePath));
        }

        #region IFile Implementation
        /// <summary>
        /// Size queries storage again on every read instead of using the cached wrapper.
        /// </summary>
        public double Size => OnlineFileStorage.GetFileOrNothing(RelativePath).Size;
        public override DateTime ModificationDate => File.ModificationDate;
        public override DateTime CreationDate => File.CreationDate;
        public override bool Exists => File != null;

        public override void Delete()
        {
            File.Delete();
        }

        protected override void MoveTo(string newPath)
        {
            File.Move(newPath);
        }

        protected override string GetNewFileOrFolderName(string newNodeName)
        {
            // The current extension is kept, so renaming report.txt with "summary" gives
            // summary.txt.
            return newNodeName + Path.GetExtension(FullName);
        }

        protected override void RenameFileOrFolder(string newName)
        {
            File.Rename(newName);
        }

        public void CopyTo(string destination)
        {
            File.DownloadTo(destination);
        }

        public Stream GetFileContent()
        {
            // Each call downloads a new temp copy. The stream opens with FileShare.ReadWrite so
            // other handles to the temp file are not blocked.
            FileInfo temp = FileSystem.CreateTempFileInfo();
            Log.Debug("Downloading " + File.Name);
            CopyTo(temp.FullName);
            Log.Debug("Finished downloading " + File.Name);
            return new FileStream(temp.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        }
        #endregion
    }
}
