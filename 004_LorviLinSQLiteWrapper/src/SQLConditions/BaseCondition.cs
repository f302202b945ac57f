/*
 * Base of the filter conditions that SQLiteRequestBuilder writes into a WHERE clause.
 * AppendToQuery lets each subclass write its own test. When null values are requested, it wraps
 * that test in parentheses and adds an OR IS NULL test on the same column.
 */
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper.SQLConditions
{
    public abstract class BaseCondition
    {
        protected readonly string ColumnName;
        private readonly bool _getNullValues;

        protected BaseCondition(string columnName, bool getNullValues)
        {
            ColumnName = columnName;
            _getNullValues = getNullValues;
        }

        internal SQLiteRequestBuilder AppendToQuery(SQLiteRequestBuilder query)
        {

            if (_getNullValues)
            {
                query.Append(" (");
                // If the subclass wrote nothing and returned false, no OR is added and only (
                // [Col] IS NULL ) appears.
                if (AppendTypeSpecificQuery(query))
                {
                    query.Or();
                }
                query.GetNull(ColumnName);
                query.Append(") ");
            }
            else
            {
                AppendTypeSpecificQuery(query);
            }

            return query;
        }

        internal abstract bool AppendTypeSpecificQuery(SQLiteRequestBuilder query);
    }
}
