/*
 * Filter payload for a reference field. It nests filters for the referenced fields in a
 * string-keyed dictionary under a conjunction.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;
    using System.Collections.Generic;

    using Newtonsoft.Json;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyReferenceFieldFilterDTO : PitchlyFieldFilterDTOBase
    {
        /// <summary>
        /// This property is left out of the JSON when null, which is its value when the constructor
        /// receives no inner filters.
        /// </summary>
        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public Dictionary<string, PitchlyFieldFilterDTOBase> Fields { get; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public Dictionary<string, bool> Include { get; }

        public PitchlyReferenceFieldFilterDTO(string conjunction, Dictionary<string, PitchlyFieldFilterDTOBase> fields = null) : base(conjunction)
        {
            Fields = fields;
            // Include always starts as an empty dictionary, so it serializes as an empty object
            // instead of being skipped. Nothing in this class adds entries to it.
            Include = new Dictionary<string, bool>();
        }

        /// <summary>
        /// This shortcut fixes the conjunction to "and".
        /// </summary>
        public static PitchlyReferenceFieldFilterDTO CreateReferenceFieldFilter(Dictionary<string, PitchlyFieldFilterDTOBase> innerFilters)
        {
            return new PitchlyReferenceFieldFilterDTO("and", innerFilters);
        }
    }
}
