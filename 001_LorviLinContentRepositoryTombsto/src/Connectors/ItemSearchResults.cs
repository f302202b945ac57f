/*
 * Holds one page of preview tombstone search results with the overall match count, the page size
 * and the number of unusable items, which defaults to zero.
 */
using System.Collections.Generic;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors 
{
    public class ItemSearchResults
    {
        public long Limit { get; private set; }
        public List<PreviewTombstone> Results { get; }
        public long Total { get; private set; }
        public long InvalidItemCount { get; }

        public ItemSearchResults(List<PreviewTombstone> results, long total, long limit, long invalidItemCount = 0)
        {
            Limit = limit;
            Total = total;
            Results = results;
            InvalidItemCount = invalidItemCount;
        }
    }
}
