/*
 * Defers creating a read service with templates until first use by holding its factory in a Lazy.
 * Each member forwards to that one instance, so whichever member is used first triggers creation.
 * Casts choose which base interface's member is called. Lazy<T> built from a Func uses thread-safe
 * ExecutionAndPublication mode, so concurrent first calls run the factory once. If the factory
 * throws, the same exception is rethrown on every later access.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.Common.Enums;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    public class LazyContentProviderReadServiceWithTemplates : IContentProviderReadServiceWithTemplates
    {
        /// <summary>
        /// Reading Value runs createFunc on the first access and returns the cached instance
        /// afterwards.
        /// </summary>
        private IContentProviderReadServiceWithTemplates ContentProviderReadServiceWithTemplates => _lazyContentProviderReadServiceWithTemplates.Value;
        private readonly Lazy<IContentProviderReadServiceWithTemplates> _lazyContentProviderReadServiceWithTemplates;

        public LazyContentProviderReadServiceWithTemplates(Func<IContentProviderReadServiceWithTemplates> createFunc)
        {
            // Nothing is created here, so construction stays cheap even if the factory does heavy
            // work.
            _lazyContentProviderReadServiceWithTemplates = new Lazy<IContentProviderReadServiceWithTemplates>(createFunc);
        }

        public string GetDataSourceLocation()
        {
            // The cast selects the IContentProvider member. If the created instance does not
            // implement that interface, it throws InvalidCastException.
            return ((IContentProvider)ContentProviderReadServiceWithTemplates).GetDataSourceLocation();
        }

        public IFilter GetServiceNameFilter()
        {
            return ((IContentProvider)ContentProviderReadServiceWithTemplates).GetServiceNameFilter();
        }

        /// <summary>
        /// A property, so every read forwards again rather than caching the item type.
        /// </summary>
        public ItemType ContentItemType => ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).ContentItemType;

        public Task<List<IFilter>> GetOrderedFiltersAsync(List<IFilter> activeFilters)
        {
            // Casts to IContentProviderReadService route read and search members to that
            // interface's implementation.
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).GetOrderedFiltersAsync(activeFilters);
        }

        public Task<List<IField>> GetOrderedFieldsAsync()
        {
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).GetOrderedFieldsAsync();
        }

        public Task<List<TombStoneIdWithAssociatedShape>> GetOrderedTombstoneShapesAsync(List<ITombstoneID> tombstoneIds)
        {
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).GetOrderedTombstoneShapesAsync(tombstoneIds);
        }

        public Task<PreviewTombstone> GetPreviewFromIDAsync(ITombstoneID id)
        {
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).GetPreviewFromIDAsync(id);
        }

        public Task<List<PreviewTombstone>> SearchAndFilterGetPreviewsAsync(List<IFilter> activeFilters, string searchString,
            int? limit = null, IFilter sortFilter = null, bool ascending = true)
        {
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).SearchAndFilterGetPreviewsAsync(activeFilters, searchString, limit, sortFilter, ascending);
        }

        public Task<long> SearchAndFilterGetResultCountAsync(List<IFilter> activeFilters, string searchString)
        {
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).SearchAndFilterGetResultCountAsync(activeFilters, searchString);
        }

        public Task<ItemSearchResults> GetContentResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, int? skip = null,
            IFilter sortFilter = null, bool ascending = true)
        {
            // All six arguments, including skip, are passed through unchanged.
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).GetContentResultsAsync(activeFilters, searchString, limit, skip, sortFilter, ascending);
        }

        public Task<IFilter> GetFilterWithUpdatedPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            return ((IContentProviderReadService)ContentProviderReadServiceWithTemplates).GetFilterWithUpdatedPossibleValuesAsync(field, activeFilters);
        }

        public INameValidator GetNameValidator()
        {
            // Members without a cast call the wrapped interface type directly.
            return ContentProviderReadServiceWithTemplates.GetNameValidator();
        }

        public Task<AccessibilityType> GetAccessibilityTypeAsync()
        {
            // The only member routed through IContentSourceAccessibility, so this call also
            // depends on the instance implementing it.
            return ((IContentSourceAccessibility)ContentProviderReadServiceWithTemplates).GetAccessibilityTypeAsync();
        }

        public string GetTemplateFilesLocation()
        {
            return ContentProviderReadServiceWithTemplates.GetTemplateFilesLocation();
        }

        public Task<List<IContentTemplate>> GetTemplatesAsync()
        {
            return ContentProviderReadServiceWithTemplates.GetTemplatesAsync();
        }
        
        public Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile)
        {
            return ContentProviderReadServiceWithTemplates.SaveTemplateAsync(template, onlyShapeDataFile);
        }

        public Task DeleteTemplateAsync(string templateName)
        {
            return ContentProviderReadServiceWithTemplates.DeleteTemplateAsync(templateName);
        }

        public Task<string> DownloadImageToLocalPathAsync(string imageIdentifier)
        {
            return ContentProviderReadServiceWithTemplates.DownloadImageToLocalPathAsync(imageIdentifier);
        }

        public Task RenameFormatAsync(string formatName, string newName)
        {
            return ContentProviderReadServiceWithTemplates.RenameFormatAsync(formatName, newName);
        }

        /// <summary>
        /// Reading Features also triggers creation if no other member has run yet.
        /// </summary>
        public DataSourceFeatures Features => ContentProviderReadServiceWithTemplates.Features;
    }
}
