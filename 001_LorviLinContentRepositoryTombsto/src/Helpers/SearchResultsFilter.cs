/*
 * Narrows and orders in-memory search results in three steps. It keeps items that pass every
 * active filter, then keeps items whose filterable Text fields contain the search string, then
 * orders them by the sort filter's field. Each filter becomes a predicate chosen by the filter
 * kind and field type, which reads the item's metadata under the field's name. The short
 * constructor leaves the fields, search string and sort filter unset, so only the filter step does
 * anything.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.Tombstone.Services;
using LorviLin.ContentRepository.FilteringModel;
using Field = LorviLin.ContentRepository.FilteringModel.Field;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    internal class SearchResultsFilter
    {
        private readonly List<IFilter> _activeFilters;
        private readonly List<Field> _fields;
        private readonly string _searchString;
        private readonly IFilter _sortFilter;
        private readonly bool _ascending;

        /// <summary>
        /// With this constructor the search string and sort filter are null, so ApplyTextSearch and
        /// Sort return their input unchanged.
        /// </summary>
        public SearchResultsFilter(List<IFilter> activeFilters)
        {
            _activeFilters = activeFilters;
        }

        public SearchResultsFilter(List<IFilter> activeFilters, List<Field> fields, string searchString, IFilter sortFilter, bool ascending)
        {
            _activeFilters = activeFilters;
            _fields = fields;
            _searchString = searchString;
            _sortFilter = sortFilter;
            _ascending = ascending;
        }

        public IEnumerable<ISearchResult> FilterAndSort(IEnumerable<ISearchResult> results)
        {
            IEnumerable<ISearchResult> filteredResults = ApplyFilters(results);
            // Materialized once so the sort works on a fixed list rather than re-running the
            // filters.
            List<ISearchResult> filteredAndSearchedResults = ApplyTextSearch(filteredResults).ToList();
            return Sort(filteredAndSearchedResults);
        }

        private IEnumerable<ISearchResult> ApplyFilters(IEnumerable<ISearchResult> results)
        {
            if (_activeFilters == null || !_activeFilters.Any())
            {
                return results;
            }

            var whereClauses = _activeFilters.Select(GetWhereClauseFunc);
            // whereClauses is a lazy Select, so every filter's predicate is rebuilt for each
            // result; an Id filter therefore throws only when there is at least one result, and
            // ToList makes that happen here.
            return results.Where(i => whereClauses.All(clause => clause(i))).ToList();
        }

        private IEnumerable<ISearchResult> ApplyTextSearch(IEnumerable<ISearchResult> results)
        {
            if (string.IsNullOrEmpty(_searchString))
            {
                return results;
            }

            string normalizedSearchString = _searchString.GetNormalizedString();
            // Only Text fields marked filterable are searched; ConstrainedText and other types
            // never match the search string.
            List<string> textFieldNames = _fields.Where(field => field.Type == FieldType.Text && field.IsFilterable).Select(field => field.Name).ToList();

            return results.Where(i => AnyTextMetadataContainsSearchString(i, textFieldNames, normalizedSearchString));
        }

        private static bool AnyTextMetadataContainsSearchString(ISearchResult i, ICollection<string> textFieldNames, string searchString)
        {
            // Both the value and the search string go through GetNormalizedString, so they are
            // compared in the same normalized form; the cast relies on Text metadata being stored
            // as a string.
            return i.Metadata.Any(m => textFieldNames.Contains(m.Key) && ((string)m.Value).GetNormalizedString().Contains(searchString));
        }

        private IEnumerable<ISearchResult> Sort(IEnumerable<ISearchResult> results)
        {
            if (_sortFilter == null)
            {
                return results;
            }

            // Keys are compared as objects by the default comparer, so values under the sort field
            // must be comparable with one another; a null key sorts first when ascending.
            return _ascending
                ? results.OrderBy(i => i.Metadata[_sortFilter.Field.Name])
                : results.OrderByDescending(i => i.Metadata[_sortFilter.Field.Name]);
        }

        private static Func<ISearchResult, bool> GetWhereClauseFunc(IFilter filter)
        {
            // Checked before the type switch, so a NotNullFilter applies to a field of any type,
            // including Id.
            if (filter is NotNullFilter)
            {
                return sr =>
                {
                    var value = sr.Metadata.GetValueOrDefault(filter.Field.Name, null);
                    if (value != null)
                    {
                        // Example: a missing key or null fails, "  " fails, and 0.0 or false
                        // passes because only strings are checked for whitespace.
                        return !(value is string textValue) || !string.IsNullOrWhiteSpace(textValue);
                    }

                    return false;
                };
            }

            switch (filter.Field.Type)
            {
                case FieldType.ConstrainedText:
                    {
                        List<string> textValues = filter.FilteredValues.AsTextValueList();

                        return sr =>
                        {
                            var textValue = (string)sr.Metadata[filter.Field.Name];
                            // && binds before ||. Example: GetNullValues true with an empty cell
                            // gives true; "Red" against ["Red"] gives true; "Red" against a null
                            // list gives false.
                            return filter.GetNullValues && string.IsNullOrEmpty(textValue) || textValues != null && textValues.Contains(textValue);
                        };
                    }
                case FieldType.ConstrainedTextList:
                    {
                        var filterValues = filter.FilteredValues.AsTextValueList();

                        return sr =>
                        {
                            var rowValues = FileValuesHelper.SplitConstrainedTextListValue((string)sr.Metadata[filter.Field.Name]).ToArray();
                            // Passes when the row shares at least one item with the filter list,
                            // or when GetNullValues is set and the row has no items.
                            return filter.GetNullValues && !rowValues.Any() || filterValues != null && rowValues.Any(v => filterValues.Contains(v));
                        };
                    }
                case FieldType.Double:
                    (double min, double max) = filter.FilteredValues.AsDoubleInterval();

                    return sr => TryEvaluateCondition<double>(sr.Metadata, filter, value => value >= min && value <= max);
                case FieldType.Date:
                    (DateTime dateMin, DateTime dateMax) = filter.FilteredValues.AsDateInterval();

                    return sr => TryEvaluateCondition<DateTime>(sr.Metadata, filter, value => value >= dateMin && value <= dateMax);
                case FieldType.Boolean:
                    List<bool> boolValues = filter.FilteredValues.AsBooleanValueList();

                    return sr => TryEvaluateCondition<bool>(sr.Metadata, filter, value => boolValues.Contains(value));
                case FieldType.Id:
                    // Thrown while the predicate is built, which aborts the whole filtering call.
                    throw new ContentProviderException($"{FieldType.Id} should not be used as a filter");
                case FieldType.Text:
                case FieldType.Unsupported:
                case FieldType.ImagePath:
                    // These types never restrict results, so a filter on them keeps every item.
                    return _ => true;
                default:
                    throw new InvalidEnumArgumentException(nameof(filter.Field.Type), (int)filter.Field.Type, typeof(FieldType));
            }
        }

        private static bool TryEvaluateCondition<T>(IReadOnlyDictionary<string, object> metadata, IFilter filter, Func<T, bool> condition)
        {
            // The indexer throws KeyNotFoundException if the field is absent from the metadata. A
            // null value, which is how the reader stores empty Boolean, Date and Double cells,
            // fails the filter. The cast unboxes, so the stored value must be exactly of type T.
            object value = metadata[filter.Field.Name];
            if (value == null)
            {
                return false;
            }
            return condition((T)value);
        }
    }
}
