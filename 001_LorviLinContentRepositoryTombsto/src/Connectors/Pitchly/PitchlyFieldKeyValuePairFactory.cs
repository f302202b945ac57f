/*
 * Chooses the key-value pair wrapper for a row column by looking up the column's FieldId in the
 * schema passed to the constructor. Scalar types such as Number, String, Date and Attachment read
 * the raw value, Ref reads the label, and EnumTags defaults to an empty array. Any other field
 * type throws ArgumentOutOfRangeException. ConvertToSearchResult only passes columns whose FieldId
 * exists in the schema.
 */
using System;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    internal class PitchlyFieldKeyValuePairFactory
    {
        private readonly DatabaseSchema _schema;

        public PitchlyFieldKeyValuePairFactory(DatabaseSchema schema)
        {
            _schema = schema;
        }

        public PitchlyFieldKeyValuePairBase FromDTO(PitchlyFieldKeyValuePairDTO baseDto)
        {
            switch (GetField(baseDto).Type)
            {
                case PitchlyFieldType.Number:
                case PitchlyFieldType.String:
                case PitchlyFieldType.TextBlock:
                case PitchlyFieldType.Currency:
                case PitchlyFieldType.Boolean:
                case PitchlyFieldType.Enum:
                case PitchlyFieldType.Date:
                case PitchlyFieldType.Attachment:
                    return new PitchlyFieldKeyValuePair(baseDto);

                case PitchlyFieldType.Ref:
                    return new PitchlyRefKeyValuePair(baseDto);

                case PitchlyFieldType.EnumTags:
                    return new PitchlyEnumTagsKeyValuePair(baseDto);

                default: throw new ArgumentOutOfRangeException(nameof(baseDto));
            }
        }

        private PitchlyField GetField(PitchlyFieldKeyValuePairDTO baseDto)
        {
            return _schema.GetField(baseDto.FieldId);
        }
    }
}
