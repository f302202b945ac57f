/*
 * Carries a single integer row count deserialized from a provider response.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyDataRowCountDTO
    {
        public int Count { get; set; }
    }
}
