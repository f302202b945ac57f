/*
 * Top level of the filter: an array of condition groups joined by one logical operator, giving two
 * levels of nesting together with ConditionGroupDTO. The constructor materializes the groups into
 * an array.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyFilterDTO
    {
        public ConditionGroupDTO[] Conditions { get; set; }

        public string LogicalOperator { get; set; }

        public PitchlyFilterDTO(IEnumerable<ConditionGroupDTO> conditions, string logicalOperator)
        {
            Conditions = conditions.ToArray();
            LogicalOperator = logicalOperator;
        }
    }
}
