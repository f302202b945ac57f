// Stand-in for the SharePoint client library (not served): a file of a document library, with its list
// item, its content and the chunked upload sessions.
using System;
using System.Collections.Generic;
using System.IO;

namespace Microsoft.SharePoint.Client
{
    public class File : ClientObject
    {
        private static readonly Dictionary<Guid, MemoryStream> Uploads = new Dictionary<Guid, MemoryStream>();

        internal File(ClientContext context, string serverRelativeUrl) : base(context)
        {
            ServerRelativeUrl = serverRelativeUrl;
        }

        public string ServerRelativeUrl { get; private set; }
        internal string LocalPath => LocalStore.ToLocalPath(Context.Host, ServerRelativeUrl);
        public string Name => LocalStore.Name(ServerRelativeUrl);
        public bool Exists => System.IO.File.Exists(LocalPath);
        public DateTime TimeCreated => System.IO.File.GetCreationTimeUtc(LocalPath);
        public DateTime TimeLastModified => System.IO.File.GetLastWriteTimeUtc(LocalPath);
        private ListItem _listItem;

        /// <summary>
        /// The same item at each access, as the server object is, until the file moves.
        /// </summary>
        public ListItem ListItemAllFields => _listItem ?? (_listItem = new ListItem(Context, ServerRelativeUrl, FileSystemObjectType.File));

        internal override void CheckExists()
        {
            if (!Exists)
            {
                throw ServerException.NotFound(ServerRelativeUrl);
            }
        }

        /// <summary>
        /// The content, read into memory.
        /// </summary>
        public ClientResult<Stream> OpenBinaryStream()
        {
            return new ClientResult<Stream>(new MemoryStream(System.IO.File.ReadAllBytes(LocalPath)));
        }

        public void MoveTo(string newUrl, MoveOperations flags)
        {
            var target = LocalStore.ToServerRelativeUrl(newUrl);
            var targetPath = LocalStore.ToLocalPath(Context.Host, target);
            if (System.IO.File.Exists(targetPath))
            {
                if (!flags.HasFlag(MoveOperations.Overwrite))
                {
                    throw new ServerException($"A file with the name {target} already exists.", typeof(InvalidOperationException).FullName);
                }
                System.IO.File.Delete(targetPath);
            }
            System.IO.File.Move(LocalPath, targetPath);
            LocalStore.MoveFields(Context.Host, ServerRelativeUrl, target);
            ServerRelativeUrl = target;
            _listItem = null;
        }

        public void DeleteObject()
        {
            System.IO.File.Delete(LocalPath);
        }

        /// <summary>
        /// Chunked upload: the chunks gather in memory and FinishUpload writes the file; each call gives the offset reached.
        /// </summary>
        public ClientResult<long> StartUpload(Guid uploadId, Stream stream)
        {
            lock (Uploads)
            {
                Uploads[uploadId] = new MemoryStream();
            }
            return ContinueUpload(uploadId, 0, stream);
        }

        public ClientResult<long> ContinueUpload(Guid uploadId, long fileOffset, Stream stream)
        {
            MemoryStream upload;
            lock (Uploads)
            {
                upload = Uploads[uploadId];
            }
            upload.Position = fileOffset;
            stream.CopyTo(upload);
            return new ClientResult<long>(upload.Length);
        }

        public File FinishUpload(Guid uploadId, long fileOffset, Stream stream)
        {
            ContinueUpload(uploadId, fileOffset, stream);
            lock (Uploads)
            {
                System.IO.File.WriteAllBytes(LocalPath, Uploads[uploadId].ToArray());
                Uploads.Remove(uploadId);
            }
            return this;
        }
    }
}
