/*
 * Groups conditions under one logical operator string. The constructor copies the sequence into an
 * array, so a lazy sequence is enumerated once at construction and later changes to its source are
 * not seen.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class ConditionGroupDTO
    {
        public ConditionDTO[] ConditionGroup { get; set; }

        public string LogicalOperator { get; set; }

        public ConditionGroupDTO(IEnumerable<ConditionDTO> conditionGroup, string logicalOperator)
        {
            ConditionGroup = conditionGroup.ToArray();
            LogicalOperator = logicalOperator;
        }
    }
}
