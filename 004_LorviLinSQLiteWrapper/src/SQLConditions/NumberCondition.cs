/*
 * Keeps rows whose column lies between a minimum and a maximum, both ends included and both bound
 * as parameters; a minimum above the maximum matches no row.
 */
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper.SQLConditions
{
    public class NumberCondition : BaseCondition
    {
        private readonly double _minimum;
        private readonly double _maximum;


        public NumberCondition(string columnName, bool getNullValues, double minimum, double maximum) : base(columnName, getNullValues)
        {
            _minimum = minimum;
            _maximum = maximum;
        }

        internal override bool AppendTypeSpecificQuery(SQLiteRequestBuilder query)
        {
            query.Between(ColumnName, _minimum, _maximum);
            return true;
        }
    }
}
