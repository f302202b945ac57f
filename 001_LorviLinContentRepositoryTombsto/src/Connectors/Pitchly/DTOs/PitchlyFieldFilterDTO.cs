/*
 * Builds per-field filter payloads. Each factory returns a filter whose conjunction is "and" and
 * which holds one anonymous object describing the comparison. Date and number intervals become a
 * single between-style comparison with the bounds under n0 and n1, and currency intervals add a
 * fixed USD currency. Booleans become is-true or is-false, and text lists go under has_any_of.
 * Through the shared base class, these filters can be placed inside PitchlyReferenceFieldFilterDTO
 * dictionaries.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyFieldFilterDTO : PitchlyFieldFilterDTOBase
    {
        /// <summary>
        /// Entries are typed as object so that the anonymous shapes serialize with their own
        /// property names.
        /// </summary>
        public List<object> Filters { get; set; }

        private const string RoundTripDateTimeFormat = "O";

        public PitchlyFieldFilterDTO(string conjunction, params object[] filters) : base(conjunction)
        {
            Filters = filters.ToList();
        }

        /// <summary>
        /// Both ends go out as round-trip strings under a single between comparison, rather than as
        /// two separate conditions.
        /// </summary>
        public static PitchlyFieldFilterDTO FromDateInterval(Tuple<DateTime, DateTime> interval)
        {
            DateTime start = interval.Item1;
            DateTime end = interval.Item2;

            string startString = start.ToString(RoundTripDateTimeFormat);
            string endString = end.ToString(RoundTripDateTimeFormat);

            return new PitchlyFieldFilterDTO(
                "and",
                new
                {
                    comparison = "between",
                    value = new
                    {
                        n0 = startString,
                        n1 = endString
                    }
                });
        }

        /// <summary>
        /// For the interval (10, 20) the payload is comparison is-between with n0 set to 10 and n1
        /// set to 20. Dates use between, while numbers use is-between.
        /// </summary>
        public static PitchlyFieldFilterDTO FromDoubleInterval(Tuple<double, double> interval)
        {
            double lowerBound = interval.Item1;
            double upperBound = interval.Item2;

            return new PitchlyFieldFilterDTO(
                "and",
                new
                {
                    comparison = "is-between",
                    value = new
                    {
                        n0 = lowerBound,
                        n1 = upperBound
                    }
                });
        }

        public static PitchlyFieldFilterDTO FromCurrencyInterval(Tuple<double, double> interval)
        {
            double lowerBound = interval.Item1;
            double upperBound = interval.Item2;

            return new PitchlyFieldFilterDTO(
                "and",
                new
                {
                    comparison = "is-between",
                    currency = "USD",
                    value = new
                    {
                        n0 = lowerBound,
                        n1 = upperBound
                    }
                });
        }

        public static PitchlyFieldFilterDTO FromBooleanValues(List<bool> values)
        {
            // Only a list with exactly one value yields a comparison: [true] gives is-true and
            // [false] gives is-false. An empty list, or one holding two or more values, gives
            // null.
            var comparison = values.Count != 1 ? null : (values.Single() ? "is-true" : "is-false");

            if (comparison == null)
            {
                // Callers receive null instead of a filter when the list is empty or holds more
                // than one value.
                return null;
            }

            return new PitchlyFieldFilterDTO(
                "and",
                new
                {
                    comparison
                });
        }

        /// <summary>
        /// Text values go under a has_any_of property, unlike the has-any-of comparison string used
        /// by ConditionDTOFactory.
        /// </summary>
        public static PitchlyFieldFilterDTO FromConstrainedTextValues(List<string> values)
        {
            return new PitchlyFieldFilterDTO(
                "and",
                new
                {
                    has_any_of = values,
                    currency = new object[0]
                });
        }
    }
}
