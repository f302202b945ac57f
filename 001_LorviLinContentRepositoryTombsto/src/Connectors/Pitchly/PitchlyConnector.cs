/*
 * Adapts a Pitchly database to the content repository's connector interface. It fetches and caches
 * the schema, turns repository filters into a Pitchly filter DTO, pages search results with a
 * cursor, and converts each returned row into a search result keyed by field id. The cached
 * _schema is set by GetSchemaAsync or WithSchema. It must be present before searches,
 * possible-value lookups or row conversion, because those dereference it directly. Paging state
 * lives in _lastCursor between calls, so successive pages must be requested in order on the same
 * instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.Common.Enums;
using LorviLin.Common.Extensions;
using LorviLin.Common.Logging;
using LorviLin.Common.Network;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters;
using LorviLin.ContentRepository.Tombstone.Helpers;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    internal class PitchlyConnector : ConnectorWithRenameFormatBase
    {
        public override string SourceUri { get; }
        public override string ConfigurationFolderLocation { get; }

        public override DataSourceFeatures Features =>
            DataSourceFeatures.Browse
            | DataSourceFeatures.InsertAll
            | DataSourceFeatures.EditTemplate
            | DataSourceFeatures.SortResults
            | DataSourceFeatures.SaveSearch;

        private readonly string _databaseId;
        private readonly IPitchlyDataProvider _pitchlyWebAdapter;
        private DatabaseSchema _schema;
        /// <summary>
        /// Holds the cursor of the last row of the previous page. Null means the next search starts
        /// from the first record.
        /// </summary>
        private string _lastCursor;
        private readonly FieldFactory _contentSourceFieldFactory;

        public PitchlyConnector(string uri, string configFolder, string databaseId, IContentTemplateHelper contentTemplateHelper,
            IPitchlyDataProvider pitchlyWebAdapter, FieldFactory contentSourceFieldFactory)
            : base(contentTemplateHelper)
        {
            SourceUri = uri;
            ConfigurationFolderLocation = configFolder;
            _databaseId = databaseId;
            _pitchlyWebAdapter = pitchlyWebAdapter;
            _contentSourceFieldFactory = contentSourceFieldFactory;
        }

        public override INameValidator GetNameValidator() => ConfigurationFolderLocation.GetNameValidator();

        public override async Task<List<Field>> GetSchemaAsync()
        {
            // Replaces the cached schema, so later lookups use the fresh field definitions.
            _schema = await _pitchlyWebAdapter.GetSchemaAsync();
            List<Field> fields = _schema.GetAllFields().Select(_contentSourceFieldFactory.FromPitchlyField).ToList();
            // When no mapped field has type Id, a synthetic ID field tied to _databaseId is
            // appended. It matches the "ID" key that ConvertToSearchResult adds to every row.
            bool noId = fields.All(f => f.Type != FieldType.Id);
            if (noId)
            {
                var idField = new Field("ID", "ID", FieldType.Id, true, false, false, _databaseId);
                fields.Add(idField);
            }

            return fields;
        }

        public override Task<List<IContentTemplate>> GetTemplatesAsync() => Task.FromResult(ContentTemplateHelper.GetTemplates().ToList());

        /// <summary>
        /// Sets the schema without a network call and returns the same instance for chaining.
        /// </summary>
        internal PitchlyConnector WithSchema(DatabaseSchema schema)
        {
            _schema = schema;
            return this;
        }

        public override async Task<SearchResults<byte[]>> GetSearchResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, int? skip = null,
            IFilter sortFilter = null, bool ascending = true)
        {
            // Only a first-page request (skip null or 0) clears the cursor. Any other skip value
            // continues from the cursor saved by the previous call, and the skip number itself is
            // never sent. For example, skip 0, then 50, then 100 walks forward page by page.
            if (skip is null or 0)
            {
                ResetCursor();
            }

            PitchlyFilterDTO pitchlyFilter = GetPitchlyFilter(activeFilters);

            PitchlyRecordConnectionDTO dataCount = await _pitchlyWebAdapter.GetSearchResultsTotalCountAsync(pitchlyFilter, searchString);
            var fieldToSortBy = _schema.GetField(sortFilter?.Field.Name);
            PitchlyRow[] dataRows = await _pitchlyWebAdapter.GetLimitedSearchResultsRowsAsync(pitchlyFilter, limit, _lastCursor, searchString, fieldToSortBy, ascending);
            SaveCursor(dataRows);
            var searchResults = dataRows.Select(ConvertToSearchResult).ToList();
            // The page size falls back to 100 when limit is null.
            return new SearchResults<byte[]>(searchResults, dataCount.TotalCount, limit ?? 100, 0);
        }

        private void SaveCursor(PitchlyRow[] rows)
        {
            // An empty page clears the cursor, so the next non-first-page request starts again
            // from the beginning.
            if (rows.Any() == false)
            {
                ResetCursor();
                return;
            }

            _lastCursor = rows.Last().Cursor;
        }

        private void ResetCursor() => _lastCursor = null;

        private PitchlyFilterDTO GetPitchlyFilter(IEnumerable<IFilter> activeFilters)
        {
            var filtersFromEnumeration = activeFilters.ToList();

            // Null and not-null filters are split out and excluded from the conditions built
            // below.
            var notNullFilters = filtersFromEnumeration.OfType<NotNullFilter>().ToList();
            var nullFilters = filtersFromEnumeration.OfType<NullFilter>().ToList();

            List<PitchlyFieldFilter> fieldFiltersWithoutTime = filtersFromEnumeration.Except(notNullFilters).Except(nullFilters)
                                                                                     .Select(filter => new PitchlyFieldFilter(GetPitchlyField(filter), filter.FilteredValues))
                                                                                     .ToList();

            // Filters on ForeignPitchlyField fields are dropped. The rest are keyed by
            // IdInDatabase, so two filters on the same field make ToDictionary throw. Each filter
            // may yield several conditions, and these are flattened.
            var conditions = fieldFiltersWithoutTime.Where(filter => filter.Field is not ForeignPitchlyField).ToList()
                                                    .ToDictionary(filter => filter.Field.IdInDatabase, ConditionDTOFactory.FromInternalFieldFilter).Values
                                                    .SelectMany(a => a);

            // All conditions go into one group joined with "and", which is wrapped in a filter
            // that is also "and".
            var pitchlyFilter = new PitchlyFilterDTO(new ConditionGroupDTO(conditions, "and").Yield(), "and");

            return pitchlyFilter;
        }

        private PitchlyField GetPitchlyField(IFilter filter) => _schema.GetField(filter.Field.Name);

        private SearchResult<byte[]> ConvertToSearchResult(PitchlyRow rowDto)
        {
            var   fieldKeyValuePairFactory = new PitchlyFieldKeyValuePairFactory(_schema);
            // Columns whose FieldId is not in the schema are dropped, and each kept value is
            // unwrapped by its type-specific pair. "ID" is added afterwards, so a column already
            // keyed "ID" makes Add throw.
            var   fields = rowDto.AllColumns.Where(col => _schema.FieldExists(col.FieldId)).ToDictionary(col => col.FieldId, dto => fieldKeyValuePairFactory.FromDTO(dto).Value);
            fields.Add("ID", rowDto.Id);
            // The timestamp is the local time of conversion, not a value from the record.
            return new SearchResult<byte[]>(rowDto.Id, DateTime.Now, null, fields);
        }

        public override async Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            var pitchlyField = _schema.GetField(field.Name);
            // Number and Currency give {min, max} as doubles from two sequential requests. Date
            // gives the raw min and max objects. Enum and EnumTags give the Restrict list, and
            // other types give an empty array.
            switch (pitchlyField.Type)
            {
                case PitchlyFieldType.Number:
                case PitchlyFieldType.Currency:
                    var minVal = Convert.ToDouble(await GetFieldMinValueAsync(pitchlyField));
                    var maxVal = Convert.ToDouble(await GetFieldMaxValueAsync(pitchlyField));
                    return new object[] {minVal, maxVal};
                case PitchlyFieldType.Date:
                    object minDate = await GetFieldMinValueAsync(pitchlyField);
                    object maxDate = await GetFieldMaxValueAsync(pitchlyField);
                    return new[] {minDate, maxDate};
                case PitchlyFieldType.Enum:
                case PitchlyFieldType.EnumTags:
                    return pitchlyField.Restrict;
                default:
                    return new object[0];
            }
        }

        private Task<object> GetFieldMinValueAsync(PitchlyField field) => _pitchlyWebAdapter.GetFieldMinValueAsync(field);

        private Task<object> GetFieldMaxValueAsync(PitchlyField field) => _pitchlyWebAdapter.GetFieldMaxValueAsync(field);

        public override Task<string> DownloadImageToLocalPathAsync(string imageIdentifier) => DownloadHelper.DownloadBytesToLocalFileAsync(imageIdentifier);

        public override async Task<AccessibilityType> GetAccessibilityAsync()
        {
            try
            {
                // Also refreshes the cached schema. Any exception is logged and reported as
                // NetworkError.
                var fields = await GetSchemaAsync();
                return fields.Any() ? AccessibilityType.Accessible : AccessibilityType.NotExists;
            }
            catch (Exception e)
            {
                Log.Error("Cannot connect to Pitchly", e);
                return AccessibilityType.NetworkError;
            }
        }
    }
}
