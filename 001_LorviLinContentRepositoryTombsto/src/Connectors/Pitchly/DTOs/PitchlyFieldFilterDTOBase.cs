/*
 * Common base for field filter payloads, holding a conjunction that the constructor sets once.
 * This shared base lets reference filters store different filter kinds in one dictionary.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public abstract class PitchlyFieldFilterDTOBase
    {
        public string Conjunction { get; }

        public PitchlyFieldFilterDTOBase(string conjunction)
        {
            Conjunction = conjunction;
        }
    }
}
