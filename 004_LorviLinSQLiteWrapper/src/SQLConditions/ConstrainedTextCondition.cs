/*
 * Matches a column against a list of strings. Each string is bound as its own parameter, and the
 * equalities are joined with OR inside parentheses.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper.SQLConditions
{
    /// <summary>
    /// The equivalent of a SELECT IN in Sqlite
    /// </summary>
    public class ConstrainedTextCondition : BaseCondition
    {
        private readonly IEnumerable<string> _values;

        public ConstrainedTextCondition(string columnName, bool getNullValues, IEnumerable<string> values) : base(columnName, getNullValues)
        {
            _values = values;
        }

        internal override bool AppendTypeSpecificQuery(SQLiteRequestBuilder query)
        {
            // A null list writes nothing and returns false, which leaves BaseCondition to write
            // only the IS NULL test when it was asked for.
            if (_values != null)
            {
                query.EqualOneOfMultipleValues(ColumnName, _values.Cast<object>().ToList());
                return true;
            }

            return false;
        }
    }
}
