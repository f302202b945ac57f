/*
 * Turns an internal field filter into a sequence of ConditionDTO objects. FromInternalFieldFilter
 * passes the field and its filtered values to FromField. FromField switches on the field type to
 * choose how the values are read (double interval, date interval, text list or boolean list) and
 * which builder makes the conditions. Interval types yield two bound conditions and text and
 * boolean types yield one. In each condition the left side is the field reference from GetLeft,
 * and the right side comes from GetBasicInput or GetCurrencyInput.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;

    using FilteringModel;


    using Common;
    using Common.Extensions;

    public class ConditionDTOFactory
    {
        /// <summary>
        /// This is the standard round-trip pattern, so date bounds serialize as ISO 8601 text that
        /// parses back to the same value.
        /// </summary>
        private const string RoundTripDateTimeFormat = "O";

        public static IEnumerable<ConditionDTO> FromInternalFieldFilter(PitchlyFieldFilter filter)
        {
            return FromField(filter.Field, filter.FilteredValues);
        }

        private static IEnumerable<ConditionDTO> FromField(PitchlyField field, IFilteredValues filteredValues)
        {
            switch (field.Type)
            {
                case PitchlyFieldType.Number:
                    return FromDoubleInterval(field, filteredValues.AsDoubleInterval());

                case PitchlyFieldType.Currency:
                    return FromCurrencyInterval(field, filteredValues.AsDoubleInterval());

                case PitchlyFieldType.Date:
                    return FromDateInterval(field, filteredValues.AsDateInterval());

                case PitchlyFieldType.Enum:
                case PitchlyFieldType.EnumTags:
                    return FromConstrainedTextValues(field, filteredValues.AsTextValueList());

                case PitchlyFieldType.Boolean:
                    return FromBooleanValues(field, filteredValues.AsBooleanValueList());

                default:
                    // A type not handled above throws instead of yielding an empty set of
                    // conditions.
                    throw new InvalidEnumArgumentException(nameof(field), (int)field.Type, typeof(PitchlyFieldType));
            }
        }

        /// <summary>
        /// For the interval (10, 20) this yields two conditions on the same field: is-more-than 10
        /// and is-less-than 20.
        /// </summary>
        private static IEnumerable<ConditionDTO> FromDoubleInterval(PitchlyField pitchlyField, Tuple<double, double> interval)
        {
            var lowerBoundValue = interval.Item1;
            var lowerBound = new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("is-more-than"), GetBasicInput(lowerBoundValue));
            var upperBoundValue = interval.Item2;
            var upperBound = new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("is-less-than"), GetBasicInput(upperBoundValue));

            return new[] { lowerBound, upperBound };
        }

        /// <summary>
        /// This works like FromDoubleInterval, except that the right sides carry a fixed USD unit
        /// through GetCurrencyInput.
        /// </summary>
        private static IEnumerable<ConditionDTO> FromCurrencyInterval(PitchlyField pitchlyField, Tuple<double, double> interval)
        {
            var lowerBoundValue = interval.Item1;
            var lowerBound = new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("is-more-than"), GetCurrencyInput(lowerBoundValue));
            var upperBoundValue = interval.Item2;
            var upperBound = new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("is-less-than"), GetCurrencyInput(upperBoundValue));

            return new[] { lowerBound, upperBound };
        }

        /// <summary>
        /// Date bounds use the after and before operators and are sent as round-trip strings rather
        /// than DateTime values.
        /// </summary>
        private static IEnumerable<ConditionDTO> FromDateInterval(PitchlyField pitchlyField, Tuple<DateTime, DateTime> interval)
        {
            var lowerBoundValue = interval.Item1.ToString(RoundTripDateTimeFormat);
            var lowerBound = new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("after"), GetBasicInput(lowerBoundValue));
            var upperBoundValue = interval.Item2.ToString(RoundTripDateTimeFormat);
            var upperBound = new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("before"), GetBasicInput(upperBoundValue));

            return new[] { lowerBound, upperBound };
        }

        /// <summary>
        /// The whole list goes into the right side of a single has-any-of condition, which Yield
        /// wraps into the sequence the caller expects.
        /// </summary>
        private static IEnumerable<ConditionDTO> FromConstrainedTextValues(PitchlyField pitchlyField, List<string> values)
        {
            return new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("has-any-of"), GetBasicInput(values)).Yield();
        }

        private static IEnumerable<ConditionDTO> FromBooleanValues(PitchlyField pitchlyField, List<bool> values)
        {
            // Only the first boolean is used, so any further values are ignored. An empty list
            // makes First throw InvalidOperationException.
            var value = values.First();

            return new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("is"), GetBasicInput(value)).Yield();
        }

        /// <summary>
        /// This public entry point builds a has-any-value condition on the field. Its right side is
        /// an empty object because this comparison takes no input value.
        /// </summary>
        public static IEnumerable<ConditionDTO> CreateNotNullFilterForField(PitchlyField pitchlyField)
        {
            return new ConditionDTO(GetLeft(pitchlyField), new ComparisonDTO("has-any-value"), new { }).Yield();
        }

        private static object GetLeft(PitchlyField pitchlyField)
        {
            // The left side names the field by its IdInDatabase rather than its display name.
            return new { type = "field", value = pitchlyField.IdInDatabase };
        }

        private static object GetBasicInput(object value)
        {
            return new { type = "input", value };
        }

        private static object GetCurrencyInput(object value)
        {
            // The unit is fixed to USD, so no other currency can be expressed through this helper.
            return new { type = "input", value, unit = "USD" };
        }
    }
}
