using System.Collections.Generic;

namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    /// <summary>
    /// An item found in a source, seen through its field values.
    /// </summary>
    public interface ISearchResult
    {
        Dictionary<string, object> Metadata { get; }
    }
}
