// Stand-in for the SharePoint client library (not served): list items, their fields, and the CAML queries
// that select them (Eq, And, Or on fields; Recursive scopes; RowLimit).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.SharePoint.Client
{
    public class ListItem : ClientObject
    {
        private readonly string _serverRelativeUrl;
        private readonly Dictionary<string, object> _fieldValues;

        internal ListItem(ClientContext context, string serverRelativeUrl, FileSystemObjectType type) : base(context)
        {
            _serverRelativeUrl = serverRelativeUrl;
            FileSystemObjectType = type;
            _fieldValues = LocalStore.ReadFields(context.Host, serverRelativeUrl);
            _fieldValues["FileLeafRef"] = LocalStore.Name(serverRelativeUrl);
            _fieldValues["FileRef"] = serverRelativeUrl;
            _fieldValues["FileDirRef"] = LocalStore.Parent(serverRelativeUrl);
            _fieldValues["FSObjType"] = (int)type;
            if (type == FileSystemObjectType.File && File.Exists)
            {
                var info = new FileInfo(File.LocalPath);
                _fieldValues["File_x0020_Size"] = info.Length;
                _fieldValues["File_x0020_Type"] = info.Extension.TrimStart('.');
                _fieldValues["Modified"] = info.LastWriteTimeUtc;
                _fieldValues["Created"] = info.CreationTimeUtc;
            }
        }

        public FileSystemObjectType FileSystemObjectType { get; }
        public File File => new File(Context, _serverRelativeUrl);
        public Folder Folder => new Folder(Context, _serverRelativeUrl);
        public Dictionary<string, object> FieldValues => _fieldValues;

        public object this[string fieldName]
        {
            get => _fieldValues[fieldName];
            set => _fieldValues[fieldName] = value;
        }

        /// <summary>
        /// Keeps the fields that are not properties of the file.
        /// </summary>
        public void Update()
        {
            var own = new[] { "FileLeafRef", "FileRef", "FileDirRef", "FSObjType", "File_x0020_Size", "File_x0020_Type", "Modified", "Created" };
            LocalStore.WriteFields(Context.Host, _serverRelativeUrl, _fieldValues.Where(f => !own.Contains(f.Key)).ToDictionary(f => f.Key, f => f.Value));
        }
    }

    public class ListItemCollection : ClientObject, IEnumerable<ListItem>
    {
        private readonly List<ListItem> _items;

        internal ListItemCollection(ClientContext context, List<ListItem> items) : base(context)
        {
            _items = items;
        }

        public IEnumerator<ListItem> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class CamlQuery
    {
        public string ViewXml { get; set; }
        public string FolderServerRelativeUrl { get; set; }

        public static CamlQuery CreateAllFoldersQuery()
        {
            return new CamlQuery
            {
                ViewXml = "<View Scope='RecursiveAll'><Query><Where><Eq><FieldRef Name='FSObjType'/><Value Type='Integer'>1</Value></Eq></Where></Query></View>"
            };
        }

        /// <summary>
        /// The items of the list (from FolderServerRelativeUrl when set) that the view selects: only the
        /// folder's own items unless the scope is recursive.
        /// </summary>
        internal List<ListItem> Run(List list)
        {
            var view = string.IsNullOrWhiteSpace(ViewXml) ? new XElement("View") : XElement.Parse(ViewXml);
            var recursive = (view.Attribute("Scope")?.Value ?? string.Empty).StartsWith("Recursive");
            var where = view.Element("Query")?.Element("Where")?.Elements().FirstOrDefault();
            var rowLimit = int.TryParse(view.Element("RowLimit")?.Value, out var limit) ? limit : int.MaxValue;
            var start = FolderServerRelativeUrl == null ? list.RootFolder : new Folder(list.Context, LocalStore.ToServerRelativeUrl(FolderServerRelativeUrl));
            return Items(start, recursive).Where(item => where == null || Matches(where, item)).Take(rowLimit).ToList();
        }

        private static IEnumerable<ListItem> Items(Folder folder, bool recursive)
        {
            foreach (var file in folder.Files)
            {
                yield return file.ListItemAllFields;
            }
            foreach (var subFolder in folder.Folders)
            {
                yield return subFolder.ListItemAllFields;
                if (recursive)
                {
                    foreach (var item in Items(subFolder, true))
                    {
                        yield return item;
                    }
                }
            }
        }

        private static bool Matches(XElement condition, ListItem item)
        {
            switch (condition.Name.LocalName)
            {
                case "And":
                    return condition.Elements().All(c => Matches(c, item));
                case "Or":
                    return condition.Elements().Any(c => Matches(c, item));
                case "Eq":
                    var field = condition.Element("FieldRef")?.Attribute("Name")?.Value;
                    var value = condition.Element("Value")?.Value;
                    return field != null && item.FieldValues.TryGetValue(field, out var actual)
                           && string.Equals(Convert.ToString(actual), value, StringComparison.OrdinalIgnoreCase);
                default:
                    throw new NotSupportedException($"CAML <{condition.Name.LocalName}> is not supported by this stand-in.");
            }
        }
    }
}
