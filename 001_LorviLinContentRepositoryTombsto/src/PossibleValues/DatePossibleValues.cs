/*
 * Tracks the date range of a filter, and widens that range to cover other date ranges when they
 * are merged into it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.ContentRepository.Tombstone.PossibleValues
{
    public class DatePossibleValues : IMergeable
    {
        public DateTime Minimum { get; private set; }
        public DateTime Maximum { get; private set; }

        public DatePossibleValues(DateTime minimum, DateTime maximum)
        {
            Minimum = minimum;
            Maximum = maximum;
        }

        public void Merge(IEnumerable<IMergeable> otherPossibleValuesEnumerable)
        {
            // Each other range can only lower Minimum or raise Maximum, so an empty sequence
            // leaves the range unchanged. An item that is not a DatePossibleValues makes Cast
            // throw when it is reached.
            foreach (var otherPossibleValues in otherPossibleValuesEnumerable.Cast<DatePossibleValues>())
            {
                if (otherPossibleValues.Minimum < Minimum)
                {
                    Minimum = otherPossibleValues.Minimum;
                }

                if (otherPossibleValues.Maximum > Maximum)
                {
                    Maximum = otherPossibleValues.Maximum;
                }
            }
        }
    }
}
