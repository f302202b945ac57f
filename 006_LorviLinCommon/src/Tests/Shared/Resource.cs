/*
 * Copies embedded manifest resources from a test assembly into new temporary files for tests to
 * read. Every public overload reduces to a type, optional '/'-separated subdirectories and a file
 * name. The type's namespace and assembly locate a resource named namespace.sub1.sub2.file. The
 * stream is copied into a random folder under the temp path, nested under directories derived from
 * the namespace. A missing resource raises an exception whose message lists likely causes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;

// ReSharper disable once CheckNamespace
namespace Tests.Shared
{
    internal static class Resource
    {
        public static FileInfo GetResourceFile(this object obj, string filename)
        {
            // obj.GetType() is the runtime type, so a derived test class looks for resources in
            // its own namespace and assembly.
            return GetResourceFileBasedOf(obj.GetType(), string.Empty, filename);
        }

        public static FileInfo GetResourceFile(this object obj, string subDirectories, string filename)
        {
            return GetResourceFileBasedOf(obj.GetType(), subDirectories, filename);
        }

        public static FileInfo GetResourceFileBasedOf<T>(string filename)
        {
            return GetResourceFileBasedOf<T>(string.Empty, filename);
        }

        public static FileInfo GetResourceFileBasedOf<T>(string subDirectories, string filename)
        {
            return GetResourceFileBasedOf(typeof(T), subDirectories, filename);
        }

        public static FileInfo GetResourceFileBasedOf(Type type, string subDirectories, string filename)
        {
            return GetFileFromFolderOf(type, SplitPathComponents(subDirectories), filename);
        }

        // filename could be like "file.pptx"
        // subComponents could be like "sub1/sub2" or "/sub1/sub2" or "sub1//sub2" or "/sub1/sub2/"
        private static FileInfo GetFileFromFolderOf(Type type, IEnumerable<string> subDirectories, string fileName)
        {
            // Segments are joined with '.', so ["sub1", "sub2"] becomes "sub1.sub2", matching how
            // embedded resource names encode folders.
            return GetFileFromFolderOf(type.Namespace, type.Assembly, string.Join(".", subDirectories), fileName);
        }

        private static FileInfo GetFileFromFolderOf(string testNamespace, Assembly assembly, string subDirectories, string fileName)
        {
            // Example: namespace "Tests.Shared", subdirectories "Data", file "a.pptx" gives
            // "Tests.Shared.Data.a.pptx".
            var resourcePath = testNamespace ?? "";
            if (!string.IsNullOrEmpty(subDirectories))
            {
                resourcePath = resourcePath + "." + subDirectories;
            }
            resourcePath = resourcePath + "." + fileName;

            using (var stream = assembly.GetManifestResourceStream(resourcePath))
            {
                if (stream == null)
                {
                    var message = BuildErrorMessage(fileName, assembly, resourcePath);
                    throw new MissingManifestResourceException(message);
                }
                // The random folder name gives each call its own copy, so repeated extractions of
                // the same resource do not collide.
                var directoryName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), GetDir(testNamespace));
                Directory.CreateDirectory(directoryName);
                var path = Path.Combine(directoryName, fileName);
                // The copy finishes and the output stream is closed before the FileInfo is
                // returned, so callers can open the file at once.
                using (var output = new FileStream(path, FileMode.Create, FileAccess.Write))
                    stream.CopyTo(output);
                return new FileInfo(path);
            }
        }

        private static string BuildErrorMessage(string fileName, Assembly assembly, string resourcePath)
        {
            string message = $"Cannot find '{resourcePath}'.\n";
            // Candidates are all resource names that contain the file name as a substring. Their
            // count (zero, one or several) picks which explanation is added.
            var resourceNames = assembly.GetManifestResourceNames().Where(name => name.Contains(fileName)).ToList();
            if (!resourceNames.Any())
            {
                message += $"File '{fileName}' was not found in the manifest.\n";
                message += "The file 'Build Action' property should be set to 'Embedded Resources'.\n";
            }
            else if (resourceNames.Count == 1)
            {
                message += $"File '{fileName}' does exist but its path is incorrect.\n";
                message += $"Requested path is '{resourcePath}' but '{resourceNames.First()}' was found.\n";
            }
            else
            {
                message += $"Multiple files named '{fileName}' were found.\n";
                message += $"The resource path '{resourcePath}' is not specific enough.\n";
                message += "List of potential candidates: [" + string.Join(",", resourceNames.Select(candidate => $"'{candidate}'")) + "].\n";
            }
            message += "Keep in mind that:\n";
            message += " 1. the test file requesting the resource must be in a folder corresponding to its namespace; and that\n";
            message += " 2. the resource file must be in a subdirectory of the test file requesting it.";

            return message;
        }

        // For a resource located at {Common.Tests.ExcelInterop}.PowerPoint.Charts.Excel.small_data.xlsx
        // returns Path.Combine(PowerPoint, Charts, Excel)
        private static string GetDir(this string resourceNamespace)
        {
            // Strips the part this namespace shares with Resource's own namespace. Example:
            // "Tests.Shared.Data" against "Tests.Shared" leaves ".Data", which splits into ["",
            // "Data"] and combines to "Data". An identical namespace leaves "", so no subfolder is
            // added.
            var currentNamespace = typeof(Resource).Namespace;
            var directory = resourceNamespace;
            if (currentNamespace != null)
            {
                var resourceCommonAncestorNamespace = resourceNamespace.GetCommonPrefixWith(currentNamespace);
                directory = directory.Substring(resourceCommonAncestorNamespace.Length);
            }
            return directory.ChangeResourceSeparatorToPathSeparator();
        }

        // resourceNamespace = {Common.Tests.ExcelInterop}.PowerPoint.Charts.Excel.small_data.xlsx
        // currentNamespace = {Common.Tests.ExcelInterop}.PowerPoint.Charts.Excel
        // should return "{Common.Tests.ExcelInterop}.PowerPoint.Charts.Excel"
        private static string GetCommonPrefixWith(this string resourceNamespace, string currentNamespace)
        {
            // The comparison is character by character and stops at the first mismatch or at the
            // end of currentNamespace. It does not respect '.' boundaries, so "Tests.SharedX"
            // shares all of "Tests.Shared".
            return new string(resourceNamespace.TakeWhile((value, i) => currentNamespace.Length > i && currentNamespace.ElementAt(i) == value).ToArray());
        }

        // {Common.Tests}.ExcelInterop.PowerPoint.Charts.Excel
        // returns {Common.Tests}\ExcelInterop\PowerPoint\Charts\Excel
        private static string ChangeResourceSeparatorToPathSeparator(this string @string)
        {
            // Aggregate folds the segments with Path.Combine from left to right; a single segment
            // comes back unchanged.
            return @string.Split('.').Aggregate(Path.Combine);
        }

        #region Utils

        private static IEnumerable<string> SplitPathComponents(string directories)
        {
            // Null or empty input yields no segments, so no subdirectory part is added to the
            // resource name.
            if (string.IsNullOrEmpty(directories))
            {
                return new List<string>();
            }
            // Example: "/sub1//sub2/" becomes "sub1//sub2/", then "sub1/sub2/", then "sub1/sub2",
            // then ["sub1", "sub2"]. The loop repeats because one Replace pass turns "///" into
            // "//".
            directories = directories.TrimStart('/');
            // This is expensive but in unit tests and this is simpler
            while (directories.Contains("//"))
            {
                directories = directories.Replace("//", "/");
            }
            directories = directories.TrimEnd('/');
            return directories.Split('/');
        }


        #endregion
    }
}
