using System;
using System.Collections.Generic;

namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// The user's choice on a filter: a list of texts or booleans, or an interval of numbers or
    /// dates. Each As method reads the choice in the form its filter type gives it.
    /// </summary>
    public class FilteredValues : IFilteredValues
    {
        public FilteredValues(object rawValue)
        {
            RawValue = rawValue;
        }

        public object RawValue { get; }
        public List<string> AsTextValueList() => (List<string>)RawValue;
        public Tuple<double, double> AsDoubleInterval() => (Tuple<double, double>)RawValue;
        public Tuple<DateTime, DateTime> AsDateInterval() => (Tuple<DateTime, DateTime>)RawValue;
        public List<bool> AsBooleanValueList() => (List<bool>)RawValue;
    }
}
