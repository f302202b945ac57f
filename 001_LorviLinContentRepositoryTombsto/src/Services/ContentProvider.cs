using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.SQLiteWrapper;
using Newtonsoft.Json.Linq;
using LorviLin.Common;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.PossibleValues;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;
using LorviLin.Common.Enums;
using LorviLin.ContentRepository.Tombstone.Connectors.Implementations.SQLiteLocal.LocalRepositories.SQlite;
using LorviLin.ContentRepository.Tombstone.Features;
using LorviLin.Common.PathAndNameValidation;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// Reads content through an IConnector for the item type fixed at construction. _fields caches
    /// the schema from the last field fetch, and building previews depends on it.
    /// </summary>
    public class ContentProvider : IContentProviderReadServiceWithTemplates, INameValidatorProvider, IContentSourceAccessibility
    {
        private readonly IConnector _connector;
        private readonly IFilter _serviceNameFilter;
        
        
        public ItemType ContentItemType { get; }
        public DataSourceFeatures Features => _connector.Features;
        /// <summary>
        /// Only GetOrderedFieldsAsync refreshes this list. Until it has run, the list is empty, so
        /// TransformData returns metadata unchanged.
        /// </summary>
        private List<Field> _fields = new List<Field>();

        internal ContentProvider(IConnector connector, ItemType type)
        {
            ContentItemType = type;
            _connector = connector;
            _serviceNameFilter = BuildServiceNameFilter();
        }

        public string GetTemplateFilesLocation()
        {
            return _connector.ConfigurationFolderLocation;
        }
        
        public string GetDataSourceLocation()
        {
           return _connector.SourceUri;
        }

        public IFilter GetServiceNameFilter()
        {
            return _serviceNameFilter;
        }
        
        public INameValidator GetNameValidator()
        {
            return _connector.GetNameValidator();
        }

        public async Task<List<IFilter>> GetOrderedFiltersAsync(List<IFilter> activeFilters)
        {
            // Builds the filters concurrently. Task.WhenAll keeps input order, so the filters
            // follow field order.
            return (await Task.WhenAll((await GetOrderedFieldsAsync()).Where(field => field.IsFilterable).Select(async (field) =>
                 await GetFilterWithUpdatedPossibleValuesAsync(field, activeFilters)))).ToList();
        }

        public async Task<List<IField>> GetOrderedFieldsAsync()
        {
            _fields = await _connector.GetSchemaAsync();
            // Editable fields come first, because true sorts before false in descending order.
            // Ties are ordered by OrderIndex.
            return _fields.OrderByDescending(field => field.IsEditable).ThenBy(field => field.OrderIndex).ToList<IField>();
        }

        public Task<List<TombStoneIdWithAssociatedShape>> GetOrderedTombstoneShapesAsync(List<ITombstoneID> tombstoneIds)
        {
            // This source has no shapes, so each id is paired with null, in input order.
            return Task.FromResult(tombstoneIds.Select(id => new TombStoneIdWithAssociatedShape(id, null)).ToList());
        }

        public Task<PreviewTombstone> GetPreviewFromIDAsync(ITombstoneID id)
        {
            throw new NotSupportedException("Getting a preview from an id is not supported with this type of provider.");
        }

        public async Task<List<IContentTemplate>> GetTemplatesAsync()
        {
            return await _connector.GetTemplatesAsync();
        }

        public async Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile)
        {
            await _connector.SaveTemplateAsync(template, onlyShapeDataFile);
        }

        public async Task DeleteTemplateAsync(string templateName)
        {
            await _connector.DeleteTemplateAsync(templateName);
        }

        public async Task RenameFormatAsync(string formatName, string newName)
        {
            await WithRequiredFeature<Task, IRenameFormat>(async (connector) => await connector.RenameFormatAsync(formatName, newName), "Renaming format");
        }

        public async Task<string> DownloadImageToLocalPathAsync(string imageIdentifier)
        {
            return await _connector.DownloadImageToLocalPathAsync(imageIdentifier);
        }

        public async Task<List<PreviewTombstone>> SearchAndFilterGetPreviewsAsync(List<IFilter> activeFilters,
            string searchString, int? limit = null, IFilter sortFilter = null, bool ascending = true)
        {
            var searchResult = await _connector.GetSearchResultsAsync(activeFilters, searchString, limit, null, sortFilter, ascending);
            return searchResult.Results.Select(BuildPreviewTombstone).ToList();
        }

        public async Task<long> SearchAndFilterGetResultCountAsync(List<IFilter> activeFilters, string searchString)
        {
            // A limit of 0 asks for no rows; only Total is read.
            return (await _connector.GetSearchResultsAsync(activeFilters, searchString, 0, null, null, false)).Total;
        }

        public async Task<ItemSearchResults> GetContentResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, int? skip = default, IFilter sortFilter = null, bool ascending = true)
        {
            var searchResults = await _connector.GetSearchResultsAsync(activeFilters, searchString, limit, skip, sortFilter, ascending);
            return new ItemSearchResults(searchResults.Results.Select(BuildPreviewTombstone).ToList(), searchResults.Total, searchResults.Limit, searchResults.InvalidItemCount);
        }

        public async Task<IFilter> GetFilterWithUpdatedPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            // The "Database" pseudo-field needs no connector query. Its only possible value is
            // this source's URI.
            if (field.Name == "Database")
            {
                return new Filter(field, new ConstrainedTextPossibleValues(new List<string> { _connector.SourceUri }));
            }
            
            // Mutates the caller's field by recording its name under this source's key.
            field.FieldNames[_connector.SourceUri] = field.Name;

            // Drops the field's own filter and any "Database" filter, so possible values reflect
            // only the other constraints. If activeFilters is null, null is passed on.
            var otherActiveFilters = activeFilters?
                .Where(filter => !Comparers.DefaultFieldComparer.Equals(filter.Field, field) && filter.Field.Name != "Database")
                .ToList();

            var possibleValues = await _connector.GetPossibleValuesAsync(field, otherActiveFilters);

            return new Filter(field, PossibleValuesFactory.Build(field.Type, possibleValues));
        }

        private PreviewTombstone BuildPreviewTombstone(SearchResult<byte[]> result)
        {
            Dictionary<string, object> metadata = TransformData(result.Metadata);
            return new PreviewTombstone(new TombstoneID(result.Id, _connector.SourceUri), metadata, result.Preview, result.LastModificationDate);
        }

        private Dictionary<string, object> TransformData(Dictionary<string, object> metadata)
        {
            // When no field is a ConstrainedTextList, metadata is returned as is and gets no
            // "Database" entry.
            if (_fields.All((f) => f.Type != FieldType.ConstrainedTextList))
            {
                return metadata;
            }
            var transformedData = metadata.ToDictionary(kvp => kvp.Key, kvp => TransformSingleData(kvp.Key, kvp.Value));
            transformedData["Database"] = _connector.SourceUri;
            return transformedData;
        }

        private object TransformSingleData(string fieldName, object data)
        {
            Field field = _fields.FirstOrDefault(f => f.Name == fieldName);
            if (field == null || field.Type != FieldType.ConstrainedTextList)
            {
                return data;
            }

            // Only JArray values become string[]. Unknown fields and other value kinds pass
            // through untouched.
            if (!(data is JArray lst))
            {
                return data;
            }

            return lst.ToObject<string[]>();
        }

        /// <summary>
        /// Calls fn only when the connector implements TFeature. Otherwise it throws
        /// NotSupportedException naming the feature and the connector type.
        /// </summary>
        private TReturn WithRequiredFeature<TReturn, TFeature>(Func<TFeature, TReturn> fn, string featureName)
        {
            if (_connector is TFeature connector)
            {
                return fn.Invoke(connector);
            }
            throw new NotSupportedException(featureName + " is not supported with this type of connector: " + _connector.GetType().Name);
        }

        private IFilter BuildServiceNameFilter()
        {
            // Not filterable, so it never appears among the schema-driven filters. Its single
            // possible value is the source URI.
            Field nameField = new Field("Database", "Database", FieldType.ConstrainedText, isEditable: true, isFilterable: false, isWritable: true, _connector.SourceUri);
            nameField.FieldNames[_connector.SourceUri] = nameField.Name;
            return new Filter(nameField, new ConstrainedTextPossibleValues(new List<string>() { _connector.SourceUri }));
        }

        public Task<AccessibilityType> GetAccessibilityTypeAsync()
        {
            return _connector.GetAccessibilityAsync();
        }
    }
}
