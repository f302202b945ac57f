/*
 * A condition that is always true or always false, written as ( 0=0 ) or ( 0=1 ); it names no
 * column and never adds an IS NULL test.
 */
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper.SQLConditions
{
    public class ConstantIsTrueCondition : BaseCondition
    {
        private readonly bool _constant;

        public ConstantIsTrueCondition(bool constant) : base(null, false)
        {
            _constant = constant;
        }

        internal override bool AppendTypeSpecificQuery(SQLiteRequestBuilder query)
        {
            query.IsTrue(_constant);
            return true;
        }
    }
}
