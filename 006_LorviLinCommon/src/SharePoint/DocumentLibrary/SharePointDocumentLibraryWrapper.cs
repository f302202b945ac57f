/*
 * Exposes a SharePoint document library, through a SharePointContextWrapper, as generic online
 * file storage: listing, finding, uploading, downloading, renaming and deleting files and folders,
 * plus existence, read-only and change checks. Listings run a CAML query through the context and
 * keep only items of the wanted FileSystemObjectType. The resulting File or Folder objects go to
 * SharePointFileWrapper.From or SharePointFolderWrapper.From, which batch-load their properties.
 * Single-item lookups go by server-relative path and return null when nothing is found. Uploads
 * are handed to Uploader, which sends a stream in one request when it fits in one block and
 * otherwise in sequential chunks sharing one upload id.
 */
namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    using Microsoft.SharePoint.Client;
    using File = Microsoft.SharePoint.Client.File;

    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Linq;

    using LorviLin.Common.Helpers;
    using LorviLin.Common.OnlineFileStorage;

    public class SharePointDocumentLibraryWrapper : IDisposable, IOnlineFileStorageWrapper
    {
        /// <summary>
        /// This context is shared with every file and folder wrapper this class creates, and
        /// disposing this wrapper disposes it.
        /// </summary>
        internal readonly SharePointContextWrapper Context;

        public StructuredPath Path => Context.DocumentLibraryPath;

        public string GetUserName => Context.GetUserName();

        public SharePointDocumentLibraryWrapper(SharePointContextWrapper context)
        {
            Context = context;
        }

        /// <summary>
        /// Uses the all-folders query and then still filters by FileSystemObjectType, so only
        /// folder items are wrapped.
        /// </summary>
        public IEnumerable<IOnlineFolderWrapper> FoldersAtAllLevels()
        {
            CamlQuery camlQuery = CamlQuery.CreateAllFoldersQuery();
            List<Folder> folders = Context.GetItems(camlQuery).Where(item => item.FileSystemObjectType == FileSystemObjectType.Folder)
                .Select(item => item.Folder)
                .ToList();

            return SharePointFolderWrapper.From(Context, folders);
        }

        /// <summary>
        /// Unlike the AtAllLevels methods, this runs a default CamlQuery with no view XML, keeping
        /// only items whose type is File.
        /// </summary>
        public IEnumerable<IOnlineFileWrapper> Files()
        {
            return SharePointFileWrapper.From(Context, GetFiles());
        }

        public IEnumerable<IOnlineFileWrapper> FilesAtAllLevelsByName(string name)
        {
            CamlQuery camlQuery = CamlQueryHelper.CreateQueryXmlToGetFilesByName(name);

            return GetFilesFromCamlQuery(camlQuery);
        }

        public IEnumerable<IOnlineFileWrapper> FilesAtAllLevelsByExtensions(IEnumerable<string> extensions)
        {
            CamlQuery camlQuery = CamlQueryHelper.CreateQueryXmlToGetFilesByExtensions(extensions);

            return GetFilesFromCamlQuery(camlQuery);
        }

        /// <summary>
        /// Shared by the name and extension searches. The helper-built query decides which items
        /// come back, and only file items are passed on to the wrappers.
        /// </summary>
        private IEnumerable<IOnlineFileWrapper> GetFilesFromCamlQuery(CamlQuery camlQuery)
        {
            List<File> files = Context.GetItems(camlQuery).Where(item => item.FileSystemObjectType == FileSystemObjectType.File)
                .Select(item => item.File)
                .ToList();

            return SharePointFileWrapper.From(Context, files);
        }

        private List<File> GetFiles()
        {
            return GetFileSytemObjects(FileSystemObjectType.File)
                .Select(item => item.File)
                .ToList();
        }

        /// <summary>
        /// Probes access by fetching a single-row view. The result is discarded, and any exception,
        /// whatever its cause, is reported as false.
        /// </summary>
        public bool AreFilesAccessible()
        {
            try
            {
                CamlQuery camlQuery = CamlQueryHelper.SingleRowView();
                Context.GetItems(camlQuery);

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private IEnumerable<ListItem> GetFileSytemObjects(FileSystemObjectType type)
        {
            CamlQuery camlQuery = new CamlQuery();
            ListItemCollection items = Context.GetItems(camlQuery);

            return items?.Where(item => item.FileSystemObjectType == type);
        }

        /// <summary>
        /// fullName becomes the upload's destination URL. The wrapper's constructor then makes one
        /// more round trip to load the new file's fields.
        /// </summary>
        public IOnlineFileWrapper UploadFile(string fullName, Stream stream)
        {
            Uploader uploader = new Uploader(Context);
            File file = uploader.Upload(fullName, stream);

            return new SharePointFileWrapper(Context, file);
        }

        /// <summary>
        /// The relative path is appended to the library path, so the uploaded file lands under this
        /// library.
        /// </summary>
        public void UploadFile(UrlLikePath relativePath, Stream stream)
        {
            UploadFile(Path.Combine(relativePath).PathAsString, stream);
        }

        public void Dispose()
        {
            Context.Dispose();
        }

        /// <summary>
        /// Lists files through Files() and deletes the one whose name matches exactly. Single
        /// throws InvalidOperationException when no file, or more than one file, has that name.
        /// </summary>
        public void DeleteFile(string name)
        {
            Files().Single(f => f.Name == name).Delete();
        }

        /// <summary>
        /// A missing file is a no-op because GetFileOrNothing returns null.
        /// </summary>
        public void DeleteFileIfExists(UrlLikePath relativePath)
        {
            GetFileOrNothing(relativePath)?.Delete();
        }

        public void RenameFileIfExists(UrlLikePath relativePath, string newName)
        {
            GetFileOrNothing(relativePath)?.Rename(newName);
        }

        /// <summary>
        /// An empty relative path creates the new folder directly in the library's root folder;
        /// otherwise it goes inside the folder found at that path.
        /// </summary>
        public void AddFolder(string name, UrlLikePath relativePath)
        {
            SharePointFolderWrapper currentFolder = GetRootFolder();

            if (!string.IsNullOrEmpty(relativePath.PathAsString))
            {
                currentFolder = InnerGetFolderOrNothing(relativePath);
            }

            currentFolder.AddFolder(name);
        }

        public void DeleteFolder(UrlLikePath relativePath)
        {
            GetFolderOrNothing(relativePath)?.Delete();
        }

        public void DownloadFile(string relativePathAsString, string destination)
        {
            UrlLikePath relativePath = new UrlLikePath(relativePathAsString);
            GetFileOrNothing(relativePath).DownloadTo(destination);
        }

        /// <summary>
        /// Returns null when the context finds no file at that server-relative URL.
        /// </summary>
        public IOnlineFileWrapper GetFileOrNothing(UrlLikePath relativePath)
        {
            File file = Context.GetFileByServerRelativeUrl(relativePath);

            return file != null ? new SharePointFileWrapper(Context, file) : null;
        }

        public IOnlineFolderWrapper GetFolderOrNothing(UrlLikePath relativePath)
        {
            return InnerGetFolderOrNothing(relativePath);
        }

        /// <summary>
        /// Returns the concrete wrapper type so AddFolder can call AddFolder on it; the public
        /// GetFolderOrNothing exposes only the interface.
        /// </summary>
        private SharePointFolderWrapper InnerGetFolderOrNothing(UrlLikePath relativePath)
        {
            Folder folder = Context.GetFolderByServerRelativePath(relativePath);
            Context.Load(folder, f => f.Exists);

            return TryGetFolderOrNothing(folder);
        }

        /// <summary>
        /// A wrapper is built only when the query reports the element as found and the folder's
        /// Exists flag is true. If Exists was never filled in, reading it throws
        /// PropertyOrFieldNotInitializedException, which is treated as a missing folder; other
        /// exceptions propagate.
        /// </summary>
        [DebuggerNonUserCode]
        [SuppressMessage("Usage", "CA1031:Do not catch general exception types", Justification = "Too much pre-work needed to permit using a PathIsFolder method before opening actual folder")]
        private SharePointFolderWrapper TryGetFolderOrNothing(Folder folder)
        {
            try
            {
                Context.Load(folder, f => f.Exists);
                return (Context.ExecuteQueryIfElementFound() && folder.Exists)
                    ? new SharePointFolderWrapper(folder, Context)
                    : null;
            }
            catch (PropertyOrFieldNotInitializedException)
            {
                return null;
            }
        }

        /// <summary>
        /// Puts the root folder in a one-element list so it goes through the same batch load as
        /// other folders, and Single returns that one wrapper. Returns null when the context
        /// reports no root folder.
        /// </summary>
        private SharePointFolderWrapper GetRootFolder()
        {
            Folder rootFolder = Context.RootFolder(null);
            if (rootFolder == null)
            {
                return null;
            }

            List<Folder> folder = new List<Folder>
            {
                rootFolder
            };

            return SharePointFolderWrapper.From(Context, folder).Single();
        }

        /// <summary>
        /// Any exception, such as a failed date read, gives false, so an unreachable library is
        /// reported as unchanged. For example, a last change at 10:05 UTC against 10:00 UTC gives
        /// true, and equal times give false.
        /// </summary>
        public bool HasChangedSince(DateTime dateTimeUtc)
        {
            try
            {
                return GetLastModificationDateUtc() > dateTimeUtc;
            }
            catch
            {
                return false;
            }
        }

        public bool IsReadOnly()
        {
            return GetRootFolder().IsReadOnly();
        }

        /// <summary>
        /// True only when the user is authenticated and the root folder exists. A null root folder
        /// counts as absent, and any exception yields false.
        /// </summary>
        [DebuggerNonUserCode]
        [SuppressMessage("Usage", "CA1031:Do not catch general exception types", Justification = "Not blocking")]
        public bool Exists()
        {
            try
            {
                return Context.IsUserAuthenticated() && 
                       (GetRootFolder()?.Exists() ?? false);
            }
            catch
            {
                return false;
            }
        }

        public DateTime GetLastModificationDateUtc()
        {
            return Context.ListLastModifiedDate();
        }
    }

    /// <summary>
    /// Uploads a stream into the library's root folder through a context, choosing a single request
    /// or a chunked session by stream length.
    /// </summary>
    internal class Uploader
    {
        /// <summary>
        /// Chunk size in bytes: with the default of 3 MB this is 3 * 1024 * 1024 = 3,145,728.
        /// </summary>
        private readonly int _blockSize;

        private readonly SharePointContextWrapper _context;

        internal Uploader(SharePointContextWrapper context, int chunkSizeInMb = 3)
        {
            _blockSize = chunkSizeInMb * 1024 * 1024;
            _context = context;
        }

        /// <summary>
        /// A stream of exactly one block still takes the single-request path; only longer streams
        /// are chunked. stream.Length is read, so the stream must support it.
        /// </summary>
        public File Upload(string destinationUrl, Stream stream)
        {
            const int rootFolderId = -1;
            Folder folder = _context.RootFolder(rootFolderId);

            return (stream.Length <= _blockSize) ? RegularUpload(folder, destinationUrl, stream) : UploadByChunk(folder, destinationUrl, stream);
        }

        /// <summary>
        /// Reads the stream block by block and sends each block in order under one upload id. For
        /// example, with a 7 MB stream and 3 MB blocks, the first 3 MB read starts the upload and
        /// the second brings the total to 6 MB and continues it. The third read returns 1 MB, the
        /// total reaches 7 MB, and FinishUpload sends it. If the reads end without the running
        /// total equalling the stream length, null is returned. Disposing the BinaryReader also
        /// disposes the caller's stream.
        /// </summary>
        private File UploadByChunk(Folder folder, string destinationUrl, Stream stream)
        {
            File uploadFile = null;
            Guid uploadId = Guid.NewGuid();

            long fileSize = stream.Length;

            using BinaryReader reader = new BinaryReader(stream);
            byte[] buffer = new byte[_blockSize];

            long fileoffset = 0;
            long totalBytesRead = 0;
            int bytesRead;
            while ((bytesRead = reader.Read(buffer, 0, buffer.Length)) > 0)
            {
                totalBytesRead += bytesRead;

                // An offset of zero means nothing has been sent yet. After StartUpload, the offset
                // returned by the server positions the next chunk.
                if (fileoffset == 0)
                {
                    (File file, long offset) = StartUpload(folder, destinationUrl, buffer, uploadId);
                    uploadFile = file;
                    fileoffset = offset;
                }
                else
                {
                    // The last chunk is detected when the byte count reaches the stream length,
                    // and it is sent with FinishUpload instead of ContinueUpload.
                    if (totalBytesRead == fileSize)
                    {
                        return FinishUpload(bytesRead, buffer, uploadFile, uploadId, fileoffset, destinationUrl);
                    }

                    fileoffset = ContinueUpload(buffer, uploadFile, uploadId, fileoffset);
                }
            }

            return null;
        }

        /// <summary>
        /// Copies only the bytes read in the last pass, so data left in the buffer from the
        /// previous chunk is not sent. After the session closes, the file is fetched again by its
        /// URL.
        /// </summary>
        private File FinishUpload(int bytesRead, byte[] buffer, File uploadFile, Guid uploadId, long fileoffset, string uniqueFileName)
        {
            byte[] z = new byte[bytesRead];
            Array.Copy(buffer, 0, z, 0, bytesRead);
            using MemoryStream stream = new MemoryStream(z);

            uploadFile.FinishUpload(uploadId, fileoffset, stream);
            _context.ExecuteQuery();

            return _context.GetFileByUrl(uniqueFileName);
        }

        /// <summary>
        /// Sends the whole buffer and returns the new offset reported by the server, which the next
        /// chunk must use.
        /// </summary>
        private long ContinueUpload(byte[] buffer, File uploadFile, Guid uploadId, long fileoffset)
        {
            using (MemoryStream s = new MemoryStream(buffer))
            {
                ClientResult<long> result = uploadFile.ContinueUpload(uploadId, fileoffset, s);
                _context.ExecuteQuery();
                fileoffset = result.Value;
            }

            return fileoffset;
        }

        /// <summary>
        /// Adds an empty file with Overwrite false and queues loading its URL and list item fields.
        /// It then starts the session with the first chunk, and all of this reaches the server in
        /// one ExecuteQuery.
        /// </summary>
        private (File file, long offset) StartUpload(Folder folder, string absoluteFileUrl, byte[] buffer, Guid uploadId)
        {
            using MemoryStream emptyContent = new MemoryStream();
            FileCreationInformation fileCreationInformation = new FileCreationInformation
            {
                ContentStream = emptyContent,
                Overwrite = false,
                Url = absoluteFileUrl
            };

            File file = folder.Files.Add(fileCreationInformation);

            _context.Load(file, f => f.ServerRelativeUrl, f => f.ListItemAllFields);

            using MemoryStream content = new MemoryStream(buffer);
            ClientResult<long> result = file.StartUpload(uploadId, content);
            _context.ExecuteQuery();
            long offset = result.Value;

            return (file, offset);
        }

        /// <summary>
        /// Adds the file with the caller's stream as content and Overwrite false, then loads it in
        /// the same round trip.
        /// </summary>
        private File RegularUpload(Folder folder, string destinationUrl, Stream stream)
        {
            FileCreationInformation fileCreationInformation = new FileCreationInformation
            {
                ContentStream = stream,
                Overwrite = false,
                Url = destinationUrl
            };

            File uploadFile = folder.Files.Add(fileCreationInformation);

            _context.Load(uploadFile);
            _context.ExecuteQuery();

            return uploadFile;
        }
    }
}
