/*
 * A provider table with its id, name and field definitions, where each field may in turn point
 * back to a table.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyTableDTO
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public PitchlyFieldDTO[] Fields { get; set; }
    }
}
