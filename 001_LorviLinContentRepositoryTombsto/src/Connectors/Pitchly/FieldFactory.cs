/*
 * Converts Pitchly fields into the repository's Field model, stamping each with the database id
 * given at construction.
 */
using System;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    internal class FieldFactory
    {
        private readonly string _databaseId;

        public FieldFactory(string databaseId)
        {
            _databaseId = databaseId;
        }

        /// <summary>
        /// The Field id is the field's UniqueId, so a foreign field carries its composite
        /// reference###id form; editability is always false, as PitchlyField.IsEditable returns.
        /// </summary>
        public Field FromPitchlyField(PitchlyField pitchlyField)
        {
            return new Field
            (
                  pitchlyField.UniqueId
                , pitchlyField.Name
                , GetFieldTypeFromPitchlyField(pitchlyField)
                , pitchlyField.IsRequired()
                , pitchlyField.IsEditable()
                , pitchlyField.IsFilterable()
                , _databaseId
            );
        }

        /// <summary>
        /// Get the LorviLin FieldType from a Pitchly field type.
        /// </summary>
        /// <exception cref="ArgumentOutOfRangeException">If the pitchly field type is unknown.</exception>
        private static FieldType GetFieldTypeFromPitchlyField(PitchlyField pitchlyField)
        {
            // The identifier check comes first: a field named exactly ID maps to FieldType.Id
            // whatever its Pitchly type, e.g. an ID of type String becomes Id, not Text.
            if (pitchlyField.IsIdentifierField())
                return FieldType.Id;
            
            switch (pitchlyField.Type)
            {
                case PitchlyFieldType.Attachment:
                    return FieldType.ImagePath;
                case PitchlyFieldType.Boolean:
                    return FieldType.Boolean;
                case PitchlyFieldType.Date:
                    return FieldType.Date;
                case PitchlyFieldType.Enum:
                    return FieldType.ConstrainedText;
                case PitchlyFieldType.EnumTags:
                    return FieldType.ConstrainedTextList;
                // Ref, TextBlock and String all become Text; Currency and Number both become
                // Double.
                case PitchlyFieldType.Ref:
                case PitchlyFieldType.TextBlock:
                case PitchlyFieldType.String:
                    return FieldType.Text;
                case PitchlyFieldType.Currency:
                case PitchlyFieldType.Number:
                    return FieldType.Double;
                default:
                    // Any other type value throws, carrying the unmapped type as the actual value.
                    throw new ArgumentOutOfRangeException(nameof(pitchlyField), pitchlyField.Type, null);
            }
        }
    }
}
