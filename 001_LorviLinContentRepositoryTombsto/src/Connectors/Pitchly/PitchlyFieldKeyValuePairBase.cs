/*
 * Wraps a row's raw field DTO and exposes its value according to the field kind. A tag enum gives
 * an empty string array when the DTO value is missing, while other fields give the raw Val or
 * null. PitchlyFieldKeyValuePairFactory picks the subclass from the schema's field type.
 */
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    internal class PitchlyEnumTagsKeyValuePair: PitchlyFieldKeyValuePairBase
    {
        public override object Value => _wrappedKeyValuePairDTO.Value?.Val ?? new string[0];

        public PitchlyEnumTagsKeyValuePair(PitchlyFieldKeyValuePairDTO pitchlyKeyValuePairDto) : base(pitchlyKeyValuePairDto)
        {
        }
    }

    internal class PitchlyFieldKeyValuePair : PitchlyFieldKeyValuePairBase
    {
        public override object Value => _wrappedKeyValuePairDTO.Value?.Val;

        public PitchlyFieldKeyValuePair(PitchlyFieldKeyValuePairDTO pitchlyKeyValuePairDto) : base(pitchlyKeyValuePairDto)
        {
        }
    }

    internal abstract class PitchlyFieldKeyValuePairBase
    {
        public abstract object Value { get; }
        protected PitchlyFieldKeyValuePairDTO _wrappedKeyValuePairDTO { get; }

        protected PitchlyFieldKeyValuePairBase(PitchlyFieldKeyValuePairDTO wrappedDto)
        {
            _wrappedKeyValuePairDTO = wrappedDto;
        }
    }
}
