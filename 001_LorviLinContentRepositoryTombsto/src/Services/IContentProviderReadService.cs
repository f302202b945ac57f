using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// Fields, filters, searches and shapes of a content source.
    /// </summary>
    public interface IContentProviderReadService : IContentProvider
    {
        ItemType ContentItemType { get; }
        Task<List<IFilter>> GetOrderedFiltersAsync(List<IFilter> activeFilters);
        Task<List<IField>> GetOrderedFieldsAsync();
        Task<List<TombStoneIdWithAssociatedShape>> GetOrderedTombstoneShapesAsync(List<ITombstoneID> tombstoneIds);
        Task<PreviewTombstone> GetPreviewFromIDAsync(ITombstoneID id);
        Task<List<PreviewTombstone>> SearchAndFilterGetPreviewsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, IFilter sortFilter = null, bool ascending = true);
        Task<long> SearchAndFilterGetResultCountAsync(List<IFilter> activeFilters, string searchString);
        Task<ItemSearchResults> GetContentResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, int? skip = null, IFilter sortFilter = null, bool ascending = true);
        Task<IFilter> GetFilterWithUpdatedPossibleValuesAsync(IField field, List<IFilter> activeFilters);
    }
}
