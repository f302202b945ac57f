/*
 * One edge of a paged record connection, holding the record node and the cursor string that marks
 * its position.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyEdgeDTO
    {
        public PitchlyNodeDTO Node { get; set; }

        public string Cursor { get; set; }
    }
}
