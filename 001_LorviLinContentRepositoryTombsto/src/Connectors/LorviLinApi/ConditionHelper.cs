/*
 * Converts a user's active filters into a Conditions object for a named service. Each filter
 * becomes an entry keyed by that service's name for the field, holding a list of values whose
 * shape depends on the field type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Services;

namespace LorviLin.ContentRepository.Tombstone.Connectors.LorviLinApi
{
    static class ConditionHelper
    {
        /// <summary>
        /// A null filter list yields empty Conditions. Otherwise NotNullFilter instances are
        /// dropped first, and if two remaining filters map to the same service field name,
        /// ToDictionary throws.
        /// </summary>
        internal static Conditions BuildConditions(string serviceName, List<IFilter> activeFilters)
        {
            if (activeFilters == null)
            {
                return new Conditions();
            }

            return new Conditions(DiscardUnsupportedFilters(activeFilters).ToDictionary(filter => filter.Field.FieldNames[serviceName], ConvertFilterToCondition));
        }

        private static List<object> ConvertFilterToCondition(IFilter filter)
        {
            switch (filter.Field.Type)
            {
                case FieldType.Text:
                case FieldType.ConstrainedText:
                case FieldType.ConstrainedTextList:
                    // Text values become a list of strings, with an extra null entry when
                    // GetNullValues is set; a missing list counts as empty, so such a filter can
                    // yield just [null].
                    var result = ToObjectList(filter.FilteredValues.AsTextValueList() ?? new List<string>());

                    if (filter.GetNullValues)
                    {
                        result.Add(null);
                    }

                    return result;
                // Range types give a two-item list, minimum then maximum, for example [0.5, 2.0].
                case FieldType.Double:
                    var (min, max) = filter.FilteredValues.AsDoubleInterval();
                    return new List<object> { min, max };
                case FieldType.Date:
                    var (minDate, maxDate) = filter.FilteredValues.AsDateInterval();
                    return new List<object> { minDate, maxDate };
                case FieldType.Boolean:
                    return ToObjectList(filter.FilteredValues.AsBooleanValueList());
                case FieldType.Unsupported:
                case FieldType.Id:
                    throw new ContentProviderException($"{FieldType.Unsupported} and {FieldType.Id} should not be used as filters");
            }
            // Reached for any FieldType value the switch does not list.
            throw new InvalidEnumArgumentException(nameof(filter.Field.Type), (int)filter.Field.Type, typeof(FieldType));
        }

        private static List<IFilter> DiscardUnsupportedFilters(List<IFilter> filters)
        {
            return filters.Where(f => !(f is NotNullFilter)).ToList();
        }

        private static List<object> ToObjectList(IEnumerable enumerable)
        {
            return enumerable.Cast<object>().ToList();
        }
    }
}
