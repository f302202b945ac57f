/*
 * One serializable search hit: an id, a last modification time, an optional preview of any type
 * and an optional metadata dictionary.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    [Serializable]
    [SerializedIn("Web requests to remote content providers", Method.Get)]
    [Legacy]
    internal class SearchResult<TPreview> : ISearchResult
    {
        public SearchResult(string id, DateTime lastModificationDate, TPreview preview = default, Dictionary<string, object> metadata = null)
        {
            this.Id = id;
            this.LastModificationDate = lastModificationDate;
            // Defaults to default(TPreview), which is null for reference types such as byte[].
            this.Preview = preview;
            this.Metadata = metadata;
        }

        public string Id { get; }
        public DateTime LastModificationDate { get; set; }
        public TPreview Preview { get; set; }
        public Dictionary<string, object> Metadata { get; set; }
    }
}
