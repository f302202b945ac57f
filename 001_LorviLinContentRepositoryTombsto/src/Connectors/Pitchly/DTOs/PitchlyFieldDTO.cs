/*
 * Describes a table field as read from the provider: its id, name and type, optional primary and
 * required flags, a choice list and its owning table.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Newtonsoft.Json;


    using Common.Attributes;
    using Common.Serialization;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyFieldDTO
    {
        public string Id { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// Type is read through the custom DefaultUnknownStringEnumConverter instead of the default
        /// enum handling.
        /// </summary>
        [JsonConverter(typeof(DefaultUnknownStringEnumConverter<PitchlyFieldType>))]
        public PitchlyFieldType Type { get; set; }

        public bool? Primary { get; set; }

        public bool? Required { get; set; }

        public string[] Choices { get; set; }

        public PitchlyTableDTO Table { get; set; }
    }
}
