/*
 * Wraps one SharePoint folder so callers can navigate, create, rename, move and delete folders and
 * list files through the IOnlineFolderWrapper abstraction. Every call runs on the shared
 * SharePointContextWrapper, queuing loads and then executing them. Wrapping a folder loads its
 * URL, properties, existence flag and timestamps. From batches these loads for many folders into
 * one round trip. Recursive file searches reuse CamlQueryHelper scoped to this folder's URL.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SharePoint.Client;
using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.Language;
using LorviLin.Common.OnlineFileStorage;
using File = Microsoft.SharePoint.Client.File;
using Folder = Microsoft.SharePoint.Client.Folder;

namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    public class SharePointFolderWrapper : IOnlineFolderWrapper
    {
        private readonly Folder _folder;
        private readonly SharePointContextWrapper _context;
        /// <summary>
        /// Prefixes the site's scheme and host to the server-relative URL, giving an absolute
        /// address used by Rename.
        /// </summary>
        public UrlLikePath Path => new UrlLikePath(_context.RootUrl + _folder.ServerRelativeUrl);
        public DateTime CreationDate => _folder.TimeCreated;
        public DateTime ModificationDate => _folder.TimeLastModified;
        internal UrlLikePath FolderRef => new UrlLikePath(_folder.ServerRelativeUrl);

        public SharePointFolderWrapper(
            Folder folder,
            SharePointContextWrapper context) : this(folder, context, false)
        {
        }
        
        /// <summary>
        /// When folderAlreadyLoaded is true, the caller must already have loaded the properties
        /// that LoadFolderProperties requests. Otherwise reading them later fails.
        /// </summary>
        private SharePointFolderWrapper(
            Folder folder,
            SharePointContextWrapper context,
            bool folderAlreadyLoaded)
        {
            _folder = folder;
            _context = context;
            if (folderAlreadyLoaded) return;
            LoadFolderProperties(_context, _folder);
            _context.ExecuteQuery();
        }

        private static void LoadFolderProperties(SharePointContextWrapper context, Folder folder)
        {
            context.Load(folder,
                f => f.ServerRelativeUrl,
                f => f.Properties,
                f => f.Exists,
                f => f.TimeLastModified,
                f => f.TimeCreated);
        }

        /// <summary>
        /// Queues property loads for every folder, then runs a single ExecuteQuery instead of one
        /// per folder. An empty list still sends one request.
        /// </summary>
        internal static IEnumerable<SharePointFolderWrapper> From(
            SharePointContextWrapper context,
            List<Folder> folders)
        {
            foreach (var folder in folders)
            {
                LoadFolderProperties(context, folder);
            }
            context.ExecuteQuery();
            return folders.Select(f => new SharePointFolderWrapper(f, context, true)).ToList();
        }

        public void AddFolder(string name)
        {
            // The child list is fetched fresh each time, and names are compared exactly, so names
            // differing only in case are not rejected here.
            ThrowIfFolderNameUsed(name);
            _folder.Folders.Add(name);
            _context.ExecuteQuery();
        }

        private void ThrowIfFolderNameUsed(string name)
        {
            _context.Load(_folder.Folders);
            _context.ExecuteQuery();
            
            if(_folder.Folders.Any(f => f.Name == name))
                throw new ErrorMessageException(string.Format(Messages.Instance.OnlineFileStorage.FolderAlreadyExists, name));
        }

        public void Delete()
        {
            _folder.DeleteObject();
            _context.ExecuteQuery();
        }

        /// <summary>
        /// Deletes files first, then empties each subfolder recursively, then deletes the now-empty
        /// subfolders. Folders() is called twice, so the child list is reloaded between the last
        /// two steps.
        /// </summary>
        public void DeleteContent()
        {
            Files().ForEach(f => f.Delete());
            Folders().ForEach(f => f.DeleteContent());
            Folders().ForEach(f => f.Delete());
        }

        public bool IsReadOnly()
        {
            // Reads the property bag loaded at construction and reports read-only when the value
            // converts to false.
            return !Convert.ToBoolean(_folder.Properties.FieldValues["vti_candeleteversion"]);
        }

        public bool Exists()
        {
            return _folder.Exists;
        }

        public void Rename(string newName)
        {
            LoadFolderProperties(_context, _folder);
            _context.Load(_folder, f => f.ListItemAllFields);
            _context.ExecuteQuery();
            
            // Replaces the last segment of the absolute Path. For example, renaming .../Docs/Old
            // to New targets .../Docs/New.
            var fullRenamedUrl = Path.Parent().Combine(newName).PathAsString;
            _folder.MoveTo(fullRenamedUrl);
            _context.ExecuteQuery();
        }

        /// <summary>
        /// newPath is passed unchanged to MoveTo. Unlike Rename, it is not built from the current
        /// Path.
        /// </summary>
        public void Move(string newPath)
        {
            LoadFolderProperties(_context, _folder);
            _context.Load(_folder, f => f.ListItemAllFields);
            _context.ExecuteQuery();
            
            _folder.MoveTo(newPath);
            _context.ExecuteQuery();
        }

        public IEnumerable<IOnlineFileWrapper> Files()
        {
            _context.Load(_folder, f => f.Files);
            _context.ExecuteQuery();
            return SharePointFileWrapper.From(_context, _folder.Files.ToList());
        }

        public IEnumerable<IOnlineFolderWrapper> Folders()
        {
            _context.Load(_folder, f => f.Folders);
            _context.ExecuteQuery();
            return From(_context, _folder.Folders.ToList());
        }

        /// <summary>
        /// A single extension produces one Eq condition with no Or, and a leading dot in it is
        /// ignored.
        /// </summary>
        public IEnumerable<IOnlineFileWrapper> GetFilesRecursively(string extension)
        {
            var camlQuery = CamlQueryHelper.CreateQueryXmlToGetFilesByExtensions(new[] { extension });
            return GetFilesFromCamlQuery(camlQuery);
        }
        
        private IEnumerable<IOnlineFileWrapper> GetFilesFromCamlQuery(CamlQuery camlQuery)
        {
            // Limits the otherwise site-wide recursive view to this folder and its descendants.
            camlQuery.FolderServerRelativeUrl = _folder.ServerRelativeUrl;
            var items = _context.GetItems(camlQuery);
            _context.Load(items);
            _context.ExecuteQuery();
            var files = items.Select(item => item.File).ToList();
            return SharePointFileWrapper.From(_context, files);
        }
    }
}
