/*
 * Extracts field values from search results and reshapes metadata. Constrained text lists are
 * stored as one string joined by "||" and are split into trimmed parts. Number and date fields
 * collapse to a minimum and a maximum, and other fields become a list of distinct values.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Connectors;

// ReSharper disable once CheckNamespace
namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    internal static class FileValuesHelper
    {
        private const string ConstrainedTextListSeparator = "||";

        public static IReadOnlyList<object> GetFieldValues(IEnumerable<ISearchResult> items, IField field)
        {
            if (field.Type == FieldType.ConstrainedTextList)
            {
                return items.SelectMany(
                    i => SplitConstrainedTextListValue((string) i.Metadata[field.Name])).Distinct().ToList();
            }

            var values = items.Select(i => i.Metadata[field.Name]).Distinct().ToList();
            if (field.Type == FieldType.Double ||
                field.Type == FieldType.Date)
            {
                // Returns exactly two entries. For distinct values 5 and 2 (from 5, 2, 5) the
                // result is [2, 5]. The values must be comparable with one another, and an empty
                // input gives two nulls.
                return new List<object> {values.Min(), values.Max()};
            }

            return values;
        }

        public static IEnumerable<string> SplitConstrainedTextListValue(string value)
        {
            // A null or empty value gives no parts. None keeps empty parts, so "red || blue" gives
            // "red" and "blue", while "a||||b" gives "a", "" and "b".
            return string.IsNullOrEmpty(value) ? new string[0] :
                value.Split(new[] { ConstrainedTextListSeparator },
                    System.StringSplitOptions.None).Select(s => s.Trim());
        }

        public static Dictionary<string, object> ArrangeMetadataForPreviewTombstone(
            IDictionary<string, object> metadataWithServiceName, IEnumerable<IField> fields)
        {
            // Copies the input so the caller's dictionary stays unchanged. Only constrained text
            // list entries are replaced with string arrays.
            var metadataWithoutServiceName = new Dictionary<string, object>(metadataWithServiceName);

            foreach (var field in fields.Where(f => f.Type == FieldType.ConstrainedTextList))
            {
                metadataWithoutServiceName[field.Name] =
                    SplitConstrainedTextListValue((string) metadataWithServiceName[field.Name]).ToArray();
            }

            return metadataWithoutServiceName;
        }
    }
}
