/*
 * A single record from the provider, made of its id and the field-value pairs that form its
 * content.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyNodeDTO
    {
        public string Id { get; set; }

        public PitchlyFieldKeyValuePairDTO[] Fields { get; set; }
    }
}
