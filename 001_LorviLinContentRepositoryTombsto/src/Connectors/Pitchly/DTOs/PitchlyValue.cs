/*
 * Holds a raw field value of any JSON type in Val, with the display label read from the _label
 * property.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Newtonsoft.Json;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyValue
    {
        public object Val { get; set; }

        [JsonProperty("_label")]
        public string Label { get; set; }
    }
}
