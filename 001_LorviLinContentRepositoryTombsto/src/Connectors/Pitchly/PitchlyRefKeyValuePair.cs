/*
 * Reads a reference column as its label rather than its raw value, giving an empty string when the
 * DTO value is missing.
 */
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    internal class PitchlyRefKeyValuePair : PitchlyFieldKeyValuePairBase
    {
        public override object Value => _wrappedKeyValuePairDTO.Value?.Label ?? "";

        public PitchlyRefKeyValuePair(PitchlyFieldKeyValuePairDTO pitchlyKeyValuePairDto) : base(pitchlyKeyValuePairDto)
        {
        }
    }
}
