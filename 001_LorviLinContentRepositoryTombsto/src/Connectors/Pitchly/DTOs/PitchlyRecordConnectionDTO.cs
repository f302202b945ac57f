/*
 * A page of record edges together with the total record count reported by the provider.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyRecordConnectionDTO
    {
        public PitchlyEdgeDTO[] Edges { get; set; }

        public int TotalCount { get; set; }
    }
}
