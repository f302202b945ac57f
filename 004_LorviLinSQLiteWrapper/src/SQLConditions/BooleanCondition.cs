/*
 * Filters a column to any of a set of boolean values, written as one bound equality per value and
 * joined with OR.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper.SQLConditions
{
    public class BooleanCondition : BaseCondition
    {
        private readonly IEnumerable<bool> _values;

        public BooleanCondition(string columnName, bool getNullValues, IEnumerable<bool> values) : base(columnName, getNullValues)
        {
            _values = values;
        }

        internal override bool AppendTypeSpecificQuery(SQLiteRequestBuilder query)
        {
            // A null set writes nothing and returns false, so BaseCondition adds only its IS NULL
            // test, if one was requested.
            if (_values == null) return false;

            query.EqualOneOfMultipleValues(ColumnName, _values.Cast<object>().ToList());
            return true;
        }
    }
}
