// Stand-in for the SharePoint client library (not served): a folder of a document library, held by its
// server-relative address and read from the local folder at each access.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.SharePoint.Client
{
    public enum FileSystemObjectType
    {
        Invalid = -1,
        File = 0,
        Folder = 1,
        Web = 2
    }

    [Flags]
    public enum MoveOperations
    {
        None = 0,
        Overwrite = 1
    }

    public class PropertyValues
    {
        internal PropertyValues(Dictionary<string, object> fieldValues)
        {
            FieldValues = fieldValues;
        }

        public Dictionary<string, object> FieldValues { get; }
    }

    public class Folder : ClientObject
    {
        internal Folder(ClientContext context, string serverRelativeUrl) : base(context)
        {
            ServerRelativeUrl = serverRelativeUrl;
        }

        public string ServerRelativeUrl { get; private set; }
        internal string LocalPath => LocalStore.ToLocalPath(Context.Host, ServerRelativeUrl);
        public string Name => LocalStore.Name(ServerRelativeUrl);
        public bool Exists => Directory.Exists(LocalPath);
        public DateTime TimeCreated => Directory.GetCreationTimeUtc(LocalPath);
        public DateTime TimeLastModified => Directory.GetLastWriteTimeUtc(LocalPath);

        /// <summary>
        /// vti_candeleteversion tells whether the user may change the folder.
        /// </summary>
        public PropertyValues Properties => new PropertyValues(new Dictionary<string, object>
        {
            { "vti_candeleteversion", Exists && !new DirectoryInfo(LocalPath).Attributes.HasFlag(FileAttributes.ReadOnly) }
        });

        public ListItem ListItemAllFields => new ListItem(Context, ServerRelativeUrl, FileSystemObjectType.Folder);
        public FolderCollection Folders => new FolderCollection(this);
        public FileCollection Files => new FileCollection(this);

        internal override void CheckExists()
        {
            if (!Exists)
            {
                throw ServerException.NotFound(ServerRelativeUrl);
            }
        }

        public void MoveTo(string newUrl)
        {
            var target = LocalStore.ToServerRelativeUrl(newUrl);
            Directory.Move(LocalPath, LocalStore.ToLocalPath(Context.Host, target));
            LocalStore.MoveFields(Context.Host, ServerRelativeUrl, target);
            ServerRelativeUrl = target;
        }

        public void DeleteObject()
        {
            Directory.Delete(LocalPath, true);
        }
    }

    public class FolderCollection : ClientObject, IEnumerable<Folder>
    {
        private readonly Folder _parent;

        internal FolderCollection(Folder parent) : base(parent.Context)
        {
            _parent = parent;
        }

        public Folder Add(string name)
        {
            var folder = new Folder(Context, LocalStore.Combine(_parent.ServerRelativeUrl, name));
            Directory.CreateDirectory(folder.LocalPath);
            return folder;
        }

        public IEnumerator<Folder> GetEnumerator()
        {
            return Directory.GetDirectories(_parent.LocalPath)
                .Select(System.IO.Path.GetFileName)
                .Where(name => !LocalStore.IsHidden(name))
                .Select(name => new Folder(Context, LocalStore.Combine(_parent.ServerRelativeUrl, name)))
                .ToList()
                .GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class FileCreationInformation
    {
        public System.IO.Stream ContentStream { get; set; }
        public bool Overwrite { get; set; }
        public string Url { get; set; }
    }

    public class FileCollection : ClientObject, IEnumerable<File>
    {
        private readonly Folder _parent;

        internal FileCollection(Folder parent) : base(parent.Context)
        {
            _parent = parent;
        }

        /// <summary>
        /// Url is a name in this folder, or a full or server-relative address; without Overwrite an
        /// existing file stops it.
        /// </summary>
        public File Add(FileCreationInformation information)
        {
            var url = information.Url.Contains("/") ? LocalStore.ToServerRelativeUrl(information.Url) : LocalStore.Combine(_parent.ServerRelativeUrl, information.Url);
            var file = new File(Context, url);
            if (file.Exists && !information.Overwrite)
            {
                throw new ServerException($"A file with the name {url} already exists.", typeof(InvalidOperationException).FullName);
            }
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(file.LocalPath));
            using (var destination = System.IO.File.Create(file.LocalPath))
            {
                information.ContentStream?.CopyTo(destination);
            }
            return file;
        }

        public IEnumerator<File> GetEnumerator()
        {
            return Directory.GetFiles(_parent.LocalPath)
                .Select(System.IO.Path.GetFileName)
                .Select(name => new File(Context, LocalStore.Combine(_parent.ServerRelativeUrl, name)))
                .ToList()
                .GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
