/*
 * Builds a flat row from a Pitchly node by replacing each reference column with the columns of the
 * record it points to. Each copied column gets a FieldId rebuilt by ForeignPitchlyField.ToUniqueId
 * from the reference field id and its own field id. The referenced record is found by the
 * reference column's inner value as a string, which must be a key in foreignRecords or the lookup
 * throws KeyNotFoundException.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    public class PitchlyRow
    {
        private PitchlyRow(string id, IEnumerable<PitchlyFieldKeyValuePairDTO> allColumns, string cursor)
        {
            Id = id;
            AllColumns = allColumns;
            Cursor = cursor;
        }

        public string Id { get; set; }
        public IEnumerable<PitchlyFieldKeyValuePairDTO> AllColumns { get; set; }
        public string Cursor { get; }

        public static PitchlyRow FromDTO(PitchlyNodeDTO node, Dictionary<string, PitchlyNodeDTO> foreignRecords, string cursor)
        {
            // A null node gives a null row rather than an exception.
            if (node == null)
            {
                return null;
            }

            // Reference columns are materialised once so that Except works against a fixed list.
            IEnumerable<PitchlyFieldKeyValuePairDTO> referenceColumns = node.Fields.Where(field => field.IsReferenceFieldValue()).ToList();
            var notReferenceColumns = node.Fields.Except(referenceColumns);
            // Except, Select and Concat are deferred. The foreign lookups and copies therefore run
            // each time AllColumns is enumerated, not here.
            var copiedForeignFields = referenceColumns.Select(column => (column.FieldId, foreignRecords[column.GetInnerValueAsString()].Fields))
                                                      .SelectMany(pair => GetForeignColumnsWithUniqueId(pair.FieldId, pair.Fields));
            var allColumns = notReferenceColumns.Concat(copiedForeignFields);
            return new PitchlyRow(node.Id, allColumns, cursor);
        }

        private static IEnumerable<PitchlyFieldKeyValuePairDTO> GetForeignColumnsWithUniqueId(string referenceFieldId, PitchlyFieldKeyValuePairDTO[] columns)
        {
            return columns.Select(col => CreateCopyWithUniqueId(referenceFieldId, col));
        }

        private static PitchlyFieldKeyValuePairDTO CreateCopyWithUniqueId(string referenceFieldId, PitchlyFieldKeyValuePairDTO col)
        {
            return new PitchlyFieldKeyValuePairDTO
            {
                FieldId = ForeignPitchlyField.ToUniqueId(referenceFieldId, col.FieldId),
                Value = col.Value
            };
        }
    }
}
