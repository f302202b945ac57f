/*
 * Wraps one comparison operator string, such as "is-more-than" or "has-any-of", which a condition
 * places between its two operands.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class ComparisonDTO
    {
        public string Operator { get; set; }

        public ComparisonDTO(string @operator)
        {
            Operator = @operator;
        }
    }
}
