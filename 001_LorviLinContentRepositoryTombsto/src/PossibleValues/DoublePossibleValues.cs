/*
 * Tracks the numeric range of a filter, and widens it to the outermost bounds of the other ranges
 * merged into it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.ContentRepository.Tombstone.PossibleValues
{
    public class DoublePossibleValues : IMergeable
    {
        public double Minimum { get; private set; }
        public double Maximum { get; private set; }

        public DoublePossibleValues(double minimum, double maximum)
        {
            Minimum = minimum;
            Maximum = maximum;
        }

        public void Merge(IEnumerable<IMergeable> otherPossibleValuesEnumerable)
        {
            // ToList lets the items be read twice. The sequence must hold at least one item, since
            // Min and Max throw on an empty one. Example: own 2..5 with others 1..4 and 3..9 gives
            // 1..9.
            var doublePossibleValues = otherPossibleValuesEnumerable.Cast<DoublePossibleValues>().ToList();
            Minimum = Math.Min(Minimum, doublePossibleValues.Min(possibleValues => possibleValues.Minimum));
            Maximum = Math.Max(Maximum, doublePossibleValues.Max(possibleValues => possibleValues.Maximum));
        }
    }
}
