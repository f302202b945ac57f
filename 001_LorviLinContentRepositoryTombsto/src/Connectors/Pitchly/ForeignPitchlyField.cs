/*
 * Models a field reached through a reference field, combining the reference field's id and name
 * with its own and taking the reference field's table.
 */
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    public class ForeignPitchlyField : PitchlyField
    {
        private const string IdPartsSeparator = "###";
        private const string NamePartsSeparator = " > ";

        /// <summary>
        /// E.g. reference id r1 and own id f2 give r1###f2, keeping it distinct from the plain
        /// field whose id is f2.
        /// </summary>
        public override string UniqueId => ToUniqueId(ReferenceFieldId, IdInDatabase);

        internal string ReferenceFieldId { get; set; }

        public ForeignPitchlyField(PitchlyFieldDTO dto, PitchlyFieldDTO referenceField) : base(dto)
        {

            ReferenceFieldId = referenceField.Id;

            Name = referenceField.Name + NamePartsSeparator + dto.Name;
            Table = referenceField.Table.Id;
        }

        internal static string ToUniqueId(string parentId, string childId)
        {
            return parentId + IdPartsSeparator + childId;
        }

        public override bool IsFilterable()
        {
            return false;
        }
    }
}
