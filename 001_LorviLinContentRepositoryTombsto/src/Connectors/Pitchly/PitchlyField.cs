/*
 * Holds a Pitchly field's DTO values and derives the required, editable and filterable flags used
 * when converting it to a Field.
 */
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    public class PitchlyField
    {
        public PitchlyField(PitchlyFieldDTO dto)
        {
            IdInDatabase = dto.Id; // WARNING - Name is no longer used as uniqueId, BE CAREFUL !
            Name = dto.Name;
            Type = dto.Type;
            Primary = dto.Primary;
            Restrict = dto.Choices;
            Required = dto.Required;
            // Table stays null when the DTO has no table.
            Table = dto.Table?.Id;
        }

        public virtual string UniqueId => IdInDatabase;
        public string Name { get; protected set; }
        public PitchlyFieldType Type { get; }
        public bool? Primary { get; }
        public bool? Required { get; }
        public string[] Restrict { get; } //Values that could be mapped for the current field
        public string Table { get; set; }
        public string IdInDatabase { get; }

        public bool IsRequired()
        {
            // A primary field is always required; a null Primary or Required counts as false.
            if (Primary.GetValueOrDefault()) return true;
            return Required.GetValueOrDefault();
        }

        public bool IsEditable()
        {
            return false;
        }

        public virtual bool IsFilterable()
        {
            // Identifier fields and Ref fields are not filterable.
            return !IsIdentifierField() && Type != PitchlyFieldType.Ref;
        }

        public bool IsIdentifierField()
        {
            // Exact, case-sensitive match: a field named Id or id is not treated as the
            // identifier.
            return Name == "ID";
        }
    }
}
