using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Collections;


namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    /// <summary>
    /// Represent the structure of a single Pitchly database, containing all the tables and fields.
    /// Note : <see href="https://pitchly.com/build/api/">Pitchly API</see> does not have a concept of database, it is a LorviLin extension.
    /// </summary>
    public class DatabaseSchema
    {
        /// <summary>
        /// Excludes foreign fields, so only the table's own fields are searched for the primary
        /// field.
        /// </summary>
        private readonly List<PitchlyField> _internalFields;
        private GenericKeyedCollection<string, PitchlyField> OrderedFields { get; set; }

        public DatabaseSchema(GenericKeyedCollection<string, PitchlyField> orderedFields)
        {
            _internalFields = orderedFields.Where(f => !(f is ForeignPitchlyField)).ToList();
            OrderedFields = orderedFields;
        }

        public PitchlyField GetPrimaryField()
        {
            // Throws unless exactly one internal field has Primary set to true.
            return _internalFields.Single(f => f.Primary.HasValue && f.Primary.Value);
        }

        public PitchlyField GetField(string fieldId)
        {
            // FieldExists treats a null result here as "no such field".
            return OrderedFields.SaferGetValueOrDefault(fieldId, null);
        }

        public List<PitchlyField> GetAllFields()
        {
            return OrderedFields.ToList();
        }

        public bool FieldExists(string fieldId)
        {
            return GetField(fieldId) != null;
        }

        /// <summary>
        /// A ForeignPitchlyField has an internal field id for his table [1] and the internal id of another field which reference him [2].
        /// A ForeignPitchlyField is always initialized to serve as the first field of his table, so we could perform a link from him to the table and this table when initialized would get this value as his value for the relation.
        /// </summary>
        /// <param name="internalFieldId">Internal id of the field referencing the foreign field</param>
        /// <returns>The first foreign field referenced by internalFieldId, or null</returns>
        public ForeignPitchlyField GetForeignField(string internalFieldId)
        {
            // Matches on the referencing field's id. If several foreign fields share that
            // reference, only the first in collection order is returned.
            return OrderedFields.OfType<ForeignPitchlyField>().FirstOrDefault(f => f.ReferenceFieldId == internalFieldId);
        }
    }
}
