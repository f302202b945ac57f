using System;
using System.Collections.Generic;

namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// Abstraction of a set of filtered values of a IFilter
    /// </summary>
    public interface IFilteredValues
    {
        /// <summary>
        /// The untyped selection. The As methods return typed views of it, as lists or as
        /// intervals.
        /// </summary>
        object RawValue { get; }
        List<string> AsTextValueList();
        Tuple<double, double> AsDoubleInterval();
        Tuple<DateTime, DateTime> AsDateInterval();
        List<bool> AsBooleanValueList();
    }
}
