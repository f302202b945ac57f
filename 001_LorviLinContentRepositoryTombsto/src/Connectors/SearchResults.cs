/*
 * Serializable page of SearchResult items with the total match count, the page size used and a
 * count of invalid items that defaults to zero; every member stays settable after construction.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    [Serializable]
    [SerializedIn("Web requests to remote content providers", Method.Get)]
    [Legacy]
    internal class SearchResults<TPreview>
    {
        public SearchResults(List<SearchResult<TPreview>> results, long total, long limit, long invalidItemCount = 0)
        {
            this.Limit = limit;
            this.Total = total;
            this.Results = results;
            this.InvalidItemCount = invalidItemCount;
        }

        public long Limit { get; set; }
        public long Total { get; set; }
        public List<SearchResult<TPreview>> Results { get; set; }
        public long InvalidItemCount { get; set; }
    }
}
