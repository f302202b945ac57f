/*
 * Holds the allowed text values of a constrained-text filter, and merges other instances into them
 * as a set union that keeps each distinct string once.
 */
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.ContentRepository.Tombstone.PossibleValues
{
    public class ConstrainedTextPossibleValues : IMergeable
    {
        public IList<string> Values { get; private set; }

        public ConstrainedTextPossibleValues(IList<string> values)
        {
            Values = values;
        }

        public void Merge(IEnumerable<IMergeable> otherPossibleValuesEnumerable)
        {
            // Other values come first and this instance's are appended, so others ["b","a"] and
            // own ["a","c"] give b, a, c. Cast throws for any item of another type.
            var otherPossibleValues = otherPossibleValuesEnumerable
                .Cast<ConstrainedTextPossibleValues>()
                .SelectMany(possibleValues => possibleValues.Values)
                .ToList();

            otherPossibleValues.AddRange(Values);

            Values = otherPossibleValues.Distinct().ToList();
        }
    }
}
