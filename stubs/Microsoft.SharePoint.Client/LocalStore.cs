// Stand-in for the SharePoint client library (not served): where the sites live on this machine.
// https://host/sites/a/Lib/x.pptx is ROOT/host/sites/a/Lib/x.pptx; list item fields that are not file
// properties are kept in ROOT/.fields/host/... as "name=value" lines, one file per item.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.SharePoint.Client
{
    internal static class LocalStore
    {
        public static string Root =>
            Environment.GetEnvironmentVariable("LORVILIN_SHAREPOINT_ROOT") ?? Path.Combine(Path.GetTempPath(), "SharePoint");

        private const string FieldsFolder = ".fields";

        public static string ToLocalPath(string host, string serverRelativeUrl)
        {
            var relative = Uri.UnescapeDataString(serverRelativeUrl ?? string.Empty).Trim('/').Replace('/', Path.DirectorySeparatorChar);
            return Path.Combine(Root, host, relative);
        }

        /// <summary>
        /// The server-relative form of an address, absolute or not.
        /// </summary>
        public static string ToServerRelativeUrl(string url)
        {
            var relative = Uri.TryCreate(url, UriKind.Absolute, out var uri) && uri.Scheme.StartsWith("http") ? uri.AbsolutePath : url;
            return "/" + Uri.UnescapeDataString(relative ?? string.Empty).Trim('/');
        }

        public static string Combine(string serverRelativeUrl, string name)
        {
            return serverRelativeUrl.TrimEnd('/') + "/" + name;
        }

        public static string Parent(string serverRelativeUrl)
        {
            var trimmed = serverRelativeUrl.TrimEnd('/');
            var index = trimmed.LastIndexOf('/');
            return index <= 0 ? "/" : trimmed.Substring(0, index);
        }

        public static string Name(string serverRelativeUrl)
        {
            return serverRelativeUrl.TrimEnd('/').Split('/').Last();
        }

        private static string FieldsPath(string host, string serverRelativeUrl)
        {
            return ToLocalPath(host, "/" + FieldsFolder + serverRelativeUrl) + ".fields";
        }

        public static Dictionary<string, object> ReadFields(string host, string serverRelativeUrl)
        {
            var path = FieldsPath(host, serverRelativeUrl);
            var fields = new Dictionary<string, object>();
            if (System.IO.File.Exists(path))
            {
                foreach (var line in System.IO.File.ReadAllLines(path).Where(l => l.Contains("=")))
                {
                    var index = line.IndexOf('=');
                    fields[line.Substring(0, index)] = Uri.UnescapeDataString(line.Substring(index + 1));
                }
            }
            return fields;
        }

        public static void WriteFields(string host, string serverRelativeUrl, IDictionary<string, object> fields)
        {
            var path = FieldsPath(host, serverRelativeUrl);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            System.IO.File.WriteAllLines(path, fields.Select(f => f.Key + "=" + Uri.EscapeDataString(f.Value?.ToString() ?? string.Empty)));
        }

        public static void MoveFields(string host, string fromUrl, string toUrl)
        {
            var from = FieldsPath(host, fromUrl);
            if (System.IO.File.Exists(from))
            {
                var to = FieldsPath(host, toUrl);
                Directory.CreateDirectory(Path.GetDirectoryName(to));
                System.IO.File.Copy(from, to, true);
                System.IO.File.Delete(from);
            }
        }

        public static bool IsHidden(string name)
        {
            return name == FieldsFolder;
        }
    }
}
