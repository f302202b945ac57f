// Stand-in for the SharePoint client library (not served): the site, its lists (document libraries, each a
// folder of the site's folder) and its user.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.SharePoint.Client
{
    public class Web : ClientObject
    {
        internal Web(ClientContext context, string serverRelativeUrl) : base(context)
        {
            ServerRelativeUrl = serverRelativeUrl;
            Lists = new ListCollection(this);
        }

        internal string ServerRelativeUrl { get; }
        public ListCollection Lists { get; }
        public User CurrentUser => new User(Context);

        public File GetFileByServerRelativeUrl(string serverRelativeUrl)
        {
            return new File(Context, LocalStore.ToServerRelativeUrl(serverRelativeUrl));
        }

        public File GetFileByUrl(string fileUrl)
        {
            return new File(Context, LocalStore.ToServerRelativeUrl(fileUrl));
        }

        public Folder GetFolderByServerRelativeUrl(string serverRelativeUrl)
        {
            return new Folder(Context, LocalStore.ToServerRelativeUrl(serverRelativeUrl));
        }
    }

    public class User : ClientObject
    {
        internal User(ClientContext context) : base(context)
        {
        }

        public string LoginName => "i:0#.f|membership|" + Environment.UserName;
    }

    public class ListCreationInformation
    {
        public string Title { get; set; }
        public string Description { get; set; }
        public int TemplateType { get; set; }
    }

    public class ListCollection : ClientObject
    {
        private readonly Web _web;

        internal ListCollection(Web web) : base(web.Context)
        {
            _web = web;
        }

        public List GetByTitle(string title)
        {
            return new List(Context, LocalStore.Combine(_web.ServerRelativeUrl, title));
        }

        public List Add(ListCreationInformation information)
        {
            var list = GetByTitle(information.Title);
            Directory.CreateDirectory(list.RootFolder.LocalPath);
            return list;
        }
    }

    public enum AddFieldOptions
    {
        DefaultValue = 0,
        AddToDefaultContentType = 1,
        AddToNoContentType = 2,
        AddToAllContentTypes = 4,
        AddFieldInternalNameHint = 8,
        AddFieldToDefaultView = 16,
        AddFieldCheckDisplayName = 32
    }

    public class Field
    {
        internal Field(string internalName)
        {
            InternalName = internalName;
        }

        public string InternalName { get; }
    }

    /// <summary>
    /// The library's columns: the built-in ones and those added, kept with the library's own fields.
    /// </summary>
    public class FieldCollection : ClientObject, IEnumerable<Field>
    {
        private const string AddedFieldsKey = "AddedFields";
        private static readonly string[] BuiltInFields = { "FileLeafRef", "FileRef", "FileDirRef", "File_x0020_Size", "File_x0020_Type", "Created", "Modified", "Title" };
        private readonly List _list;

        internal FieldCollection(List list) : base(list.Context)
        {
            _list = list;
        }

        private IEnumerable<string> AddedFields =>
            (LocalStore.ReadFields(Context.Host, _list.ServerRelativeUrl).TryGetValue(AddedFieldsKey, out var value) ? value.ToString() : string.Empty)
            .Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

        /// <summary>
        /// Reads the Name attribute of the field's XML.
        /// </summary>
        public Field AddFieldAsXml(string schemaXml, bool addToDefaultView, AddFieldOptions options)
        {
            var name = System.Xml.Linq.XElement.Parse(schemaXml.Replace('\'', '"')).Attribute("Name")?.Value;
            var fields = LocalStore.ReadFields(Context.Host, _list.ServerRelativeUrl);
            fields[AddedFieldsKey] = string.Join(";", AddedFields.Concat(new[] { name }).Distinct());
            LocalStore.WriteFields(Context.Host, _list.ServerRelativeUrl, fields);
            return new Field(name);
        }

        public IEnumerator<Field> GetEnumerator()
        {
            return BuiltInFields.Concat(AddedFields).Select(name => new Field(name)).GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class List : ClientObject
    {
        internal List(ClientContext context, string serverRelativeUrl) : base(context)
        {
            ServerRelativeUrl = serverRelativeUrl;
            RootFolder = new Folder(context, serverRelativeUrl);
            Fields = new FieldCollection(this);
        }

        internal string ServerRelativeUrl { get; }
        public Folder RootFolder { get; }
        public FieldCollection Fields { get; }

        /// <summary>
        /// The latest change to any file or folder of the library, in UTC.
        /// </summary>
        public DateTime LastItemModifiedDate
        {
            get
            {
                var root = new DirectoryInfo(RootFolder.LocalPath);
                return root.EnumerateFileSystemInfos("*", SearchOption.AllDirectories)
                    .Select(info => info.LastWriteTimeUtc)
                    .Concat(new[] { root.LastWriteTimeUtc })
                    .Max();
            }
        }

        internal override void CheckExists()
        {
            if (!Directory.Exists(RootFolder.LocalPath))
            {
                throw new ServerException($"List '{LocalStore.Name(ServerRelativeUrl)}' does not exist at site with URL '{Context.Url}'.", typeof(ArgumentException).FullName);
            }
        }

        public ListItemCollection GetItems(CamlQuery query)
        {
            return new ListItemCollection(Context, query.Run(this));
        }

        public void DeleteObject()
        {
            Directory.Delete(RootFolder.LocalPath, true);
        }
    }
}
