/*
 * Matches a column against a search pattern through SQLite REGEXP, with the pattern bound as a
 * parameter. It never adds an IS NULL test.
 */
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper.SQLConditions
{
    /// <summary>
    /// The equivalent of a REGEXP condition in Sqlite
    /// </summary>
    public class TextCondition : BaseCondition
    {
        private readonly string _search;

        public TextCondition(string columnName, string search) : base(columnName, false)
        {
            _search = search;
        }

        internal override bool AppendTypeSpecificQuery(SQLiteRequestBuilder query)
        {

            query.Contains(ColumnName, _search);
            return true;

        }
    }
}
