/*
 * Builds CAML view XML strings and wraps them in CamlQuery objects for searching a document
 * library by file extension or file name, or for fetching one row. Each public method composes
 * small private builders, nesting Where conditions in a Query element and that in a View element.
 * The two file searches add Scope='Recursive' so items in subfolders are returned. A caller can
 * still narrow a query to one folder through its FolderServerRelativeUrl.
 */
using System;
using System.Collections.Generic;
using Microsoft.SharePoint.Client;

namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    public static class CamlQueryHelper
    {
        /// <summary>
        /// If the sequence is empty, no Query element is emitted at all, so the recursive view has
        /// no filter.
        /// </summary>
        public static CamlQuery CreateQueryXmlToGetFilesByExtensions(IEnumerable<string> extensions)
            => new CamlQuery {
                ViewXml = BuildRecursiveView(BuildQueryFilterByExtensions(extensions))
            };

        public static CamlQuery CreateQueryXmlToGetFilesByName(string name)
            => new CamlQuery {
                ViewXml = BuildRecursiveView(BuildQueryFilter(FilterByName(name)))
            };

        /// <summary>
        /// The Where element is empty and the view is not recursive, so at most one top-level item
        /// comes back.
        /// </summary>
        public static CamlQuery SingleRowView()
            => new CamlQuery {
                ViewXml = BuildView(
                    BuildQueryFilter(string.Empty),
                    BuildRowLimit(1))
            };

        private static string BuildRecursiveView(string content)
            => $"<View Scope='Recursive'>{content}</View>";
        
        private static string BuildView(params string[] parameters)
            => $"<View>{string.Join(string.Empty, parameters)}</View>";

        private static string BuildQueryFilter(string conditions)
            => $"<Query><Where>{conditions}</Where></Query>";

        /// <summary>
        /// Paged='False' makes the limit a total cap rather than a page size.
        /// </summary>
        private static string BuildRowLimit(int numberOfRows)
            => $"<RowLimit Paged='False'>{numberOfRows}</RowLimit>";

        private static string BuildQueryFilterByExtensions(IEnumerable<string> extensions)
        {
            // The enumerator is advanced here and then passed on, so the recursive builder always
            // starts on a valid current element.
            var extensionsEnumerator = extensions.GetEnumerator();
            
            return extensionsEnumerator.MoveNext()
                ? BuildQueryFilter(
                    CreateRecursiveExtensionsDisjunctionTag(extensionsEnumerator))
                : $"";
        }

        /// <summary>
        /// Builds a right-nested disjunction that consumes the enumerator as it recurses. For
        /// example, "pdf", ".docx" and "xlsx" give Or(pdf, Or(docx, xlsx)). A single extension
        /// gives a bare Eq with no Or, and the recursion depth equals the number of extensions.
        /// </summary>
        private static string CreateRecursiveExtensionsDisjunctionTag(IEnumerator<string> extensionsEnumerator)
        {
            var currentExtensionTag = FilterByExtension(extensionsEnumerator.Current);
            return extensionsEnumerator.MoveNext()
                ? $"<Or>{currentExtensionTag}{CreateRecursiveExtensionsDisjunctionTag(extensionsEnumerator)}</Or>"
                : currentExtensionTag;
        }
        
        /// <summary>
        /// A leading dot is stripped, so ".pdf" and "pdf" produce the same condition.
        /// </summary>
        private static string FilterByExtension(string extension)
            => $"<Eq><FieldRef Name='File_x0020_Type'/><Value Type='Text'>{extension.TrimStart('.')}</Value></Eq>";

        /// <summary>
        /// The name is XML-escaped so characters such as &amp;, &lt; or quotes cannot break the
        /// surrounding markup.
        /// </summary>
        private static string FilterByName(string name)
            => $"<Eq><FieldRef Name='FileLeafRef'/><Value Type='Text'>{System.Security.SecurityElement.Escape(name)}</Value></Eq>";
    }
}
