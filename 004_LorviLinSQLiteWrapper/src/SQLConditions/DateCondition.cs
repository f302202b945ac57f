/*
 * Keeps rows whose column's calendar date falls between two dates, both ends included. Column and
 * bounds all pass through SQLite date(), so the time of day is ignored on both sides.
 */
using System;
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper.SQLConditions
{
    public class DateCondition : BaseCondition
    {
        private readonly DateTime _startDate;
        private readonly DateTime _endDate;

        public DateCondition(string columnName, bool getNullValues, DateTime startDate, DateTime endDate) : base(columnName, getNullValues)
        {
            _startDate = startDate;
            _endDate = endDate;
        }

        internal override bool AppendTypeSpecificQuery(SQLiteRequestBuilder query)
        {
            query.Between(ColumnName, _startDate, _endDate);
            return true;
        }
    }
}
