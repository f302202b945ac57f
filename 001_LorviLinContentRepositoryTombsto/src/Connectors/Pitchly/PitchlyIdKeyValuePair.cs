/*
 * Exposes an identifier pair's value, returning an empty string array instead of null when the DTO
 * value or its Val is missing.
 */
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    internal class PitchlyIdKeyValuePair : PitchlyFieldKeyValuePairBase
    {
        public PitchlyIdKeyValuePair(PitchlyFieldKeyValuePairDTO pitchlyKeyValuePairDto) : base(pitchlyKeyValuePairDto) { }

        public override object Value
        {
            get { return _wrappedKeyValuePairDTO.Value?.Val ?? new string[0]; }
        }
    }
}
