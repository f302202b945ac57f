/*
 * Wraps one SharePoint File from a library and exposes its name, size, path and dates, content
 * reads, field reads and writes, delete, rename and move. Each change is sent to the server with
 * ExecuteQuery on the shared context. The constructor or the static From loads the file's list
 * item fields and timestamps, and From batches that load for many files into a single round trip.
 * Name, Size and Path are read lazily from the loaded field values the first time they are used.
 */
namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    using Microsoft.SharePoint.Client;
    using File = Microsoft.SharePoint.Client.File;

    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;

    using LorviLin.Common.Helpers;
    using LorviLin.Common.OnlineFileStorage;

    // Use this class only when a file is known to be in SharePoint
    public class SharePointFileWrapper : IOnlineFileWrapper
    {
        private readonly SharePointContextWrapper _context;
        private readonly File _file;

        /// <summary>
        /// These read from ListItemAllFields, so they depend on LoadSharepointFile having run and
        /// been executed before first access.
        /// </summary>
        private readonly Lazy<string> _name;
        private readonly Lazy<int> _size;
        private readonly Lazy<string> _path;

        public string Name => _name.Value;

        public int Size => _size.Value;

        public DateTime ModificationDate => _file.TimeLastModified;

        public DateTime CreationDate => _file.TimeCreated;

        public string Path => _path.Value;

        private UrlLikePath FileRef => new UrlLikePath((string)_file.ListItemAllFields["FileRef"]);

        internal SharePointFileWrapper(SharePointContextWrapper context, File file) : this(context, file, false)
        {
        }

        private SharePointFileWrapper(SharePointContextWrapper context, File file, bool fileAlreadyLoaded)
        {
            _context = context;
            _file = file;

            _name = new Lazy<string>(() => (string)_file.ListItemAllFields.FieldValues["FileLeafRef"]);
            _size = new Lazy<int>(() => Convert.ToInt32(_file.ListItemAllFields.FieldValues["File_x0020_Size"]));
            // If FileRef is null, the path is just the context's RootUrl, since concatenating a
            // null string adds nothing.
            _path = new Lazy<string>(() => context.RootUrl + _file.ListItemAllFields.FieldValues["FileRef"]?.ToString());

            if (fileAlreadyLoaded)
            {
                return;
            }

            LoadSharepointFile(context, file);

            context.ExecuteQuery();
        }

        private static void LoadSharepointFile(SharePointContextWrapper context, File file)
        {
            context.Load(file,
                f => f.ListItemAllFields,
                f => f.TimeLastModified,
                f => f.TimeCreated);
        }

        /// <summary>
        /// Queues the load for every file, then sends a single ExecuteQuery. The Select is lazy, so
        /// wrappers are created again each time the result is enumerated. Because fileAlreadyLoaded
        /// is true, enumerating again causes no further round trips.
        /// </summary>
        internal static IEnumerable<IOnlineFileWrapper> From(SharePointContextWrapper context, List<File> files)
        {
            foreach (File file in files)
            {
                LoadSharepointFile(context, file);
            }

            context.ExecuteQuery();

            return files.Select(f => new SharePointFileWrapper(context, f, true));
        }

        /// <summary>
        /// Writes the field on the list item, marks the item for update, and commits both in one
        /// round trip.
        /// </summary>
        public void TrySetValue(string fieldName, string value)
        {
            _file.ListItemAllFields[fieldName] = value;
            _file.ListItemAllFields.Update();
            _context.ExecuteQuery();
        }

        /// <summary>
        /// Any exception while reading the field returns null instead of throwing.
        /// </summary>
        [DebuggerNonUserCode]
        public string TryGetValue(string fieldName)
        {
            try
            {
                return (string)_file.ListItemAllFields[fieldName];
            }
            catch
            {
                return null;
            }
        }

        public void Delete()
        {
            _file.DeleteObject();
            _context.ExecuteQuery();
        }

        /// <summary>
        /// The binary stream request and the file load travel in the same round trip.
        /// FileMode.Create replaces any existing file at the destination.
        /// </summary>
        public void DownloadTo(string destination)
        {
            ClientResult<Stream> data = _file.OpenBinaryStream();
            _context.Load(_file);
            _context.ExecuteQuery();

            using FileStream fs = new FileStream(destination, FileMode.Create);

            data?.Value.CopyTo(fs);
        }

        public string GetFileContent()
        {
            ClientResult<Stream> data = _file.OpenBinaryStream();
            _context.Load(_file);
            _context.ExecuteQuery();

            using StreamReader reader = new StreamReader(data.Value);

            return reader.ReadToEnd();
        }

        /// <summary>
        /// The array length comes from Size, the File_x0020_Size field value loaded with the list
        /// item.
        /// </summary>
        public byte[] GetFileBinaryContent()
        {
            ClientResult<Stream> data = _file.OpenBinaryStream();
            _context.Load(_file);
            _context.ExecuteQuery();

            byte[] bytes = new byte[Size];

            data?.Value.Read(bytes, 0, Size);

            return bytes;
        }

        /// <summary>
        /// The returned stream is handed to the caller to read and dispose.
        /// </summary>
        public Stream GetFileContentAsStream()
        {
            ClientResult<Stream> data = _file.OpenBinaryStream();
            _context.Load(_file);
            _context.ExecuteQuery();

            return data?.Value;
        }

        /// <summary>
        /// Reloads the fields so FileDirRef is current, then moves the file within its own folder
        /// with Overwrite. For example, FileDirRef '/sites/s/Lib/Sub' and newName 'b.txt' give
        /// '/sites/s/Lib/Sub/b.txt', replacing any file already there.
        /// </summary>
        public void Rename(string newName)
        {
            LoadSharepointFile(_context, _file);

            _context.ExecuteQuery();
            _file.MoveTo(_file.ListItemAllFields["FileDirRef"]?.ToString() + "/" + newName, MoveOperations.Overwrite);

            _context.ExecuteQuery();
        }

        /// <summary>
        /// newPath is passed as given with MoveOperations.None, so unlike Rename it does not ask to
        /// overwrite.
        /// </summary>
        public void Move(string newPath)
        {
            LoadSharepointFile(_context, _file);

            _context.ExecuteQuery();
            _file.MoveTo(newPath, MoveOperations.None);

            _context.ExecuteQuery();
        }

        /// <summary>
        /// Works only with SharePointFolderWrapper; any other folder implementation fails the cast
        /// with InvalidCastException.
        /// </summary>
        public UrlLikePath RelativePathFrom(IOnlineFolderWrapper folder)
        {
            return (UrlLikePath)FileRef.RelativePathFrom(((SharePointFolderWrapper)folder).FolderRef);
        }
    }
}
