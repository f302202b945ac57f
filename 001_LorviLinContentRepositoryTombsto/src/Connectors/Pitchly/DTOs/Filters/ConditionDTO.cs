/*
 * Holds one filter condition as a left operand, a comparison and a right operand. The operands are
 * typed as object so that the anonymous shapes built by ConditionDTOFactory serialize with
 * whatever properties they carry.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class ConditionDTO
    {
        public object Left { get; set; }

        public ComparisonDTO Comparison { get; set; }

        public object Right { get; set; }

        public ConditionDTO(object left, ComparisonDTO comparison, object right)
        {
            Left = left;
            Comparison = comparison;
            Right = right;
        }
    }
}
