/*
 * Generic envelope for a GraphQL reply that keys each result of type T by its name inside the data
 * object.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;
    using System.Collections.Generic;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class GraphQLResponseDTO<T>
    {
        public Dictionary<string, T> Data { get; set; }
    }
}
