/*
 * Swaps a freshly prepared binaries folder into place under an install folder, keeping the
 * previous one so it can be restored. The base class holds five folder paths, and
 * `TrySwitchBinaries` runs in order: delete the old-binaries folder, move the live folder there,
 * then move the new folder into the live path. If that last move fails, it tries to move the old
 * folder back. The derived class derives all five paths from one install folder. It also lazily
 * resolves where updates come from: a SharePoint library or a local "Updates" folder.
 */
using System;
using System.IO;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.Common.Helpers.Tools;
using LorviLin.Common.OnlineFileStorage;
using LorviLin.Common.SharePoint.DocumentLibrary;

namespace LorviLin.Common.AutoUpdate
{
    public class AutoUpdateFolders
    {
        private readonly string _bin;
        private readonly string _download;
        private readonly string _newBin;
        private readonly string _oldBin;
        private readonly string _unpackBin;

        /// <summary>
        /// Each property builds a new DirectoryInfo, so `Exists` and similar members reflect the
        /// disk at the time of access rather than a cached state.
        /// </summary>
        public DirectoryInfo Bin => new DirectoryInfo(_bin);
        public DirectoryInfo Download => new DirectoryInfo(_download);
        public DirectoryInfo NewBin => new DirectoryInfo(_newBin);
        public DirectoryInfo OldBin => new DirectoryInfo(_oldBin);
        public DirectoryInfo UnpackBin => new DirectoryInfo(_unpackBin);

        protected AutoUpdateFolders(string bin, string download, string newBin, string oldBin, string unpackBin)
        {
            _bin = bin;
            _download = download;
            _newBin = newBin;
            _oldBin = oldBin;
            _unpackBin = unpackBin;

        }

        /// <summary>
        /// Returns false without touching NewBin if the current binaries could not be parked. Every
        /// failure is reported through the logger instead of being thrown.
        /// </summary>
        public bool TrySwitchBinaries(Action<string, Exception> logger)
        {
            if (!TryMoveBinToOldBin(logger))
            {
                return false;
            }

            try
            {
                // The retry wrapper reruns the move on failure; if it still fails the exception
                // reaches the catch below.
                GetRetryWrapper().RetryAction(() => { NewBin.MoveTo(Bin.FullName); });
                return true;
            }
            catch (Exception e)
            {
                logger.Invoke("Failed to move NewBinaries folder", e);
                TryRestoreOldBin(logger);
                return false;
            }
        }

        /// <summary>
        /// A new wrapper is built for each use, always with the same three arguments.
        /// </summary>
        private static RetryWrapper GetRetryWrapper()
        {
            return new RetryWrapper(500, 1000, 1500);
        }

        private bool TryMoveBinToOldBin(Action<string, Exception> logger)
        {
            try
            {
                // DirectoryInfo.MoveTo throws when the destination already exists, so a leftover
                // OldBin must be removed before Bin can be moved onto its path.
                if (OldBin.Exists)
                {
                    OldBin.SaferDeleteFolderAndContent();
                }
            }
            catch (Exception e)
            {
                logger.Invoke("Failed to delete OldBinaries folder", e);
                return false;
            }

            try
            {
                // This move has no retry, unlike the two moves that use the retry wrapper.
                Bin.MoveTo(OldBin.FullName);
            }
            catch (Exception e)
            {
                logger.Invoke("Failed to move Binaries folder", e);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Failure here is only logged; the caller still gets false from TrySwitchBinaries and Bin
        /// may then be missing.
        /// </summary>
        private void TryRestoreOldBin(Action<string, Exception> logger)
        {
            try
            {
                GetRetryWrapper().RetryAction(() => { OldBin.MoveTo(Bin.FullName); });
            }
            catch (Exception e)
            {
                logger.Invoke("Failed to restore OldBinaries folder", e);
            }
        }
    }

    public class Folders : AutoUpdateFolders
    {
        private readonly string _localRepository;
        private readonly Lazy<IFolder> _source;

        private static string GetSubFolder(string installFolder, string subFolder)
        {
            return Path.Combine(installFolder, subFolder);
        }

        public IFolder Source => _source.Value;

        /// <summary>
        /// For example, an install folder `C:\App` gives `C:\App\Binaries`,
        /// `C:\App\UpdatesDownload`, `C:\App\NewBinaries`, `C:\App\OldBinaries` and
        /// `C:\App\UnpackBinaries`.
        /// </summary>
        public Folders(string installFolder, string localRepository) : base(GetSubFolder(installFolder, "Binaries"), GetSubFolder(installFolder, "UpdatesDownload"), GetSubFolder(installFolder, "NewBinaries"), GetSubFolder(installFolder, "OldBinaries"), GetSubFolder(installFolder, "UnpackBinaries"))
        {
            _localRepository = localRepository;
            // Lazy defers building the source until Source is first read, and builds it at most
            // once.
            _source = new Lazy<IFolder>(BuildSourceFolder);
        }

        private IFolder BuildSourceFolder()
        {
            var sourcePath = _localRepository.ToStructuredPath();
            var sourcesUrl = sourcePath.Combine("Updates");

            // Only the local branch uses the "Updates" subpath. The SharePoint branch hands the
            // repository path itself to OnlineFolder, with a context built for auto-update.
            if (sourcePath.IsSharepoint())
            {
                return new OnlineFolder(
                    new SharePointDocumentLibraryWrapper(SharePointService.Instance.SharePointContextFactory.BuildForAutoUpdate(sourcePath)),
                    (UrlLikePath)sourcePath);
            }
            return new LocalFolder(sourcesUrl.ToString());
        }
    }
}
