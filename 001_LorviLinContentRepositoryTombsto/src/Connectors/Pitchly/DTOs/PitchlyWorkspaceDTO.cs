/*
 * Workspace content as read from the provider, reduced to the array of its tables.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyWorkspaceDTO
    {
        public PitchlyTableDTO[] Tables { get; set; }
    }
}
