/*
 * Builds SQLite statement text together with the list of parameters it refers to. Static factories
 * start a new builder for each kind of statement, and instance methods append text in the order
 * they are called, so WHERE, conditions, ORDER BY and LIMIT have to be added in SQL order. Values
 * go through ConvertParamToSqlString, which stores a numbered SQLiteParameter and writes only its
 * name. Table and column names, date bounds and the limit go straight into the text. The finished
 * text is read through ToString or the implicit string conversion and is run together with
 * Parameters.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;
using System.Text;
using LorviLin.SQLiteWrapper.SQLConditions;

namespace LorviLin.SQLiteWrapper.Wrapper
{

    internal class SQLiteRequestBuilder
    {
        private readonly StringBuilder _queryBuilder = new StringBuilder();

        /// <summary>
        /// Holds the parameters in the order they were added; their names come from the list's size
        /// at the time, so the list must not be cleared or reordered while a statement is being
        /// built.
        /// </summary>
        internal readonly List<SQLiteParameter> Parameters = new List<SQLiteParameter>();

        /// <summary>
        /// Used only for date bounds, and only the date part counts because the literal is wrapped
        /// in date().
        /// </summary>
        private const string SQLiteDateTimeFormat = "yyyy-MM-dd HH:mm:ss";

        /// <summary>
        /// Returns bare text with no parameters; for example, table T with {Id: INTEGER} gives
        /// CREATE TABLE IF NOT EXISTS [T] ([Id] INTEGER).
        /// </summary>
        internal static string CreateTableIfNotExists(string tableName, Dictionary<string, string> columnNameTypes)
        {
            var columnNameTypesString = string.Join(",", columnNameTypes.Select(c => "[" + c.Key + "] " + c.Value));
            return
                @"CREATE TABLE IF NOT EXISTS
                [" + tableName + @"]
                (" + columnNameTypesString + ")";
        }

        internal static SQLiteRequestBuilder GetInsertQueryWithParameters(string tableName, Dictionary<string, object> columnNamesToValues)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();

            var columnNames = string.Join(",", columnNamesToValues.Keys.Select(key => "[" + key + "]"));
            var value = string.Join(",", columnNamesToValues.Values.Select(sqliteRequestBuilder.ConvertParamToSqlString));

            return sqliteRequestBuilder.Append("INSERT INTO [" + tableName + "] (" + columnNames + ") VALUES (" + value + ")");
        }

        internal static SQLiteRequestBuilder GetUpdateQueryWithParameters(string tableName, string conditionColumn, object equal, Dictionary<string, object> columnNamesToValues)
        {
            return GetUpdateQueryWithParameters(tableName, columnNamesToValues)
                .Where().Equal(conditionColumn, equal);
        }

        /// <summary>
        /// Without a WHERE clause appended afterwards, the update applies to every row; the
        /// trailing space leaves room for one.
        /// </summary>
        internal static SQLiteRequestBuilder GetUpdateQueryWithParameters(string tableName, Dictionary<string, object> columnNamesToValues)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();

            var concatenations = new List<string>();
            foreach (var kvp in columnNamesToValues)
            {
                var concatElements = new[] { "[" + kvp.Key + "]", sqliteRequestBuilder.ConvertParamToSqlString(kvp.Value) };
                concatenations.Add(string.Join("=", concatElements));
            }

            var values = string.Join(",", concatenations);

            return sqliteRequestBuilder.Append("UPDATE [" + tableName + "] " + "SET " + values + " ");
        }

        /// <summary>
        /// Removes a column by copying the table. A new table is built from completeSchema without
        /// that column, the rows are copied over, the original is dropped and the copy is renamed,
        /// all in one transaction. completeSchema must list every column to keep, with its type,
        /// and no table named temporarydroppingtable may already exist.
        /// </summary>
        internal static SQLiteRequestBuilder GetDropColumnQuery(string tableName, string columnToDelete, Dictionary<string, string> completeSchema)
        {
            var columnNameAndTypeString = string.Join(",", completeSchema.Where(kvp => kvp.Key != columnToDelete).Select(kvp => "[" + kvp.Key + "] " + kvp.Value));
            var columnNamesString = string.Join(",", completeSchema.Where(kvp => kvp.Key != columnToDelete).Select(kvp => "[" + kvp.Key + "]"));

            var sqliteRequestBuilder = new SQLiteRequestBuilder();

            return sqliteRequestBuilder.Append(
                @"BEGIN TRANSACTION;
                                CREATE TABLE temporarydroppingtable(" + columnNameAndTypeString + @");
                                INSERT INTO temporarydroppingtable SELECT " + columnNamesString + " FROM [" + tableName + @"];
                                DROP TABLE [" + tableName + @"];
                                ALTER TABLE temporarydroppingtable RENAME TO [" + tableName + @"];
                                COMMIT; ");

        }

        /// <summary>
        /// Conditions come first, then ORDER BY, then LIMIT; a null or empty orderBy leaves out the
        /// ordering and a null limit leaves out the limit.
        /// </summary>
        internal static SQLiteRequestBuilder GetFilteredRowsQuery(string tableName, List<string> columnsToGet, List<BaseCondition> filters, int? limit, string orderBy, bool ascending)
        {

            var query = Select(tableName, columnsToGet.ToArray())
                .AppendConditions(filters);

            if (!string.IsNullOrEmpty(orderBy))
            {
                query.OrderBy(orderBy, ascending);
            }

            if (limit != null)
            {
                query.Limit((int)limit);
            }

            return query;
        }

        internal static SQLiteRequestBuilder GetCountQuery(string tableName, List<BaseCondition> filters)
        {
            return Count(tableName).AppendConditions(filters);
        }

        /// <summary>
        /// Non-text filters are joined with AND, text filters form one OR group in parentheses, and
        /// the two parts are joined with AND. For example, a number, a boolean and two text filters
        /// give WHERE n AND b AND ( t1 OR t2 ). Only the exact TextCondition type counts as text.
        /// Null or empty filters add no WHERE at all.
        /// </summary>
        private SQLiteRequestBuilder AppendConditions(List<BaseCondition> filters)
        {

            if (filters == null || !filters.Any())
            {
                return this;
            }

            Where();

            var textFilters = filters.Where(f => f.GetType() == typeof(TextCondition)).ToList();
            var otherFilters = filters.Where(f => f.GetType() != typeof(TextCondition)).ToList();

            AppendNonTextConditions(otherFilters);

            // The joining AND is written only when both groups are present, so the clause never
            // starts or ends with it.
            if (otherFilters.Any() && textFilters.Any())
            {
                And();
            }

            AppendTextConditions(textFilters);

            return this;
        }

        private void AppendTextConditions(List<BaseCondition> textFilters)
        {

            if (textFilters.Any())
            {
                AppendFiltersWithOr(textFilters);
            }
        }

        private void AppendNonTextConditions(List<BaseCondition> otherFilters)
        {

            if (otherFilters.Any())
            {
                AppendFiltersWithAnd(otherFilters);
            }
        }

        /// <summary>
        /// Writes every filter but the last followed by AND, then the last one alone, so no AND
        /// trails; the caller only calls this with a non-empty list, which Last needs.
        /// </summary>
        private void AppendFiltersWithAnd(List<BaseCondition> filters)
        {

            for (var i = 0; i < filters.Count - 1; i++)
            {
                filters[i].AppendToQuery(this).And();
            }
            filters.Last().AppendToQuery(this);
        }

        /// <summary>
        /// Same pattern as the AND join but with OR, and the whole group sits in parentheses so it
        /// binds as one term next to the AND group.
        /// </summary>
        private void AppendFiltersWithOr(List<BaseCondition> filters)
        {

            Append(" ( ");
            for (var i = 0; i < filters.Count - 1; i++)
            {
                filters[i].AppendToQuery(this).Or();
            }
            filters.Last().AppendToQuery(this);
            Append(" ) ");
        }

        /// <summary>
        /// MIN skips NULLs and gives NULL when the table has no non-null value; MAX below behaves
        /// the same way.
        /// </summary>
        internal static SQLiteRequestBuilder GetMinValueQuery(string tableName, string column)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append("SELECT MIN([" + column + "]) FROM [" + tableName + "];");
        }

        internal static SQLiteRequestBuilder GetMaxValueQuery(string tableName, string column)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append("SELECT MAX([" + column + "]) FROM [" + tableName + "];");
        }

        internal static SQLiteRequestBuilder GetAddColumnQueryWithParameters(string tableName, string nameOfColumnToAdd, string type)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append("ALTER TABLE [" + tableName + "] ADD COLUMN [" + nameOfColumnToAdd + "] " + type);
        }

        internal static SQLiteRequestBuilder GetDeleteRowsQueryWithParameters(string tableName, string column, object equal)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append("DELETE FROM [" + tableName + "]")
                .Where().Equal(column, equal);
        }

        /// <summary>
        /// Adds an SQLiteParameter to the Parameters list and returns its name so it can be inserted in the Query
        /// </summary>
        private string ConvertParamToSqlString(object v)
        {

            // SpecifyKind changes only the Kind marker, not the clock value, so a local time is
            // stored as it reads and is not converted.
            if (v is DateTime)
            {//throw away the kind property to insert it in the UTC format
                var dt = (DateTime)v;
                v = DateTime.SpecifyKind(dt, DateTimeKind.Unspecified);
            }
            // The name comes from the current count, so each builder numbers its values @param0,
            // @param1 and so on, with no repeats.
            var paramName = $"@param{Parameters.Count}";
            Parameters.Add(new SQLiteParameter(paramName, v));
            return paramName;
        }

        internal static SQLiteRequestBuilder GetEqualQuery(string tableName, string fieldName, List<object> values, List<string> columnsToGet)
        {
            return Select(tableName, columnsToGet.ToArray()).Where().EqualOneOfMultipleValues(fieldName, values);
        }

        /// <summary>
        /// Both the condition column and columnToGet are selected, so each returned value comes
        /// with the key it matched.
        /// </summary>
        internal static SQLiteRequestBuilder GetEntrisByConditionQuery(string tableName, string conditionColumn, List<object> equal, string columnToGet)
        {

            return Select(tableName, conditionColumn, columnToGet).Where().EqualOneOfMultipleValues(conditionColumn, equal);
        }

        /// <summary>
        /// Each column is put in brackets; for example, Select("T", "A", "B") gives SELECT [A],[B]
        /// FROM [T].
        /// </summary>
        internal static SQLiteRequestBuilder Select(string tableName, params string[] columnsToGet)
        {

            var columnNames = string.Join(",", columnsToGet.Select(column => "[" + column + "]"));

            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append(" SELECT " + columnNames + " FROM [" + tableName + "]");
        }

        internal static SQLiteRequestBuilder Count(string tableName)
        {

            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append("SELECT COUNT(*) FROM [" + tableName + "] ");
        }


        internal static SQLiteRequestBuilder SelectAll(string tableName)
        {

            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append("SELECT * FROM [" + tableName + "] ");
        }


        /// <summary>
        /// Returns the distinct values of one column, filtered with the same AND and OR grouping as
        /// GetFilteredRowsQuery.
        /// </summary>
        internal static SQLiteRequestBuilder SelectOneColumnDistinct(string tableName, string fieldName, List<BaseCondition> conditions)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();
            return sqliteRequestBuilder.Append("SELECT DISTINCT [" + fieldName + "] FROM [" + tableName + "] ")
                .AppendConditions(conditions);
        }

        #region internal functions
        private SQLiteRequestBuilder Where()
        {
            return Append(" WHERE ");
        }

        /// <summary>
        /// The limit is written into the text as a number, not bound as a parameter.
        /// </summary>
        private void Limit(int limit)
        {
            Append($" LIMIT {limit} ");
        }

        /// <summary>
        /// The column name goes in as given, without brackets, and COLLATE NOCASE makes the
        /// ordering ignore the case of ASCII letters.
        /// </summary>
        private SQLiteRequestBuilder OrderBy(string column, bool asc)
        {
            var order = asc ? "ASC" : "DESC";
            return Append(" ORDER BY " + column + " COLLATE NOCASE " + order + " ");
        }

        private static string SqliteDate(string fieldOrValue)
        {
            return "date(" + fieldOrValue + ")";
        }

        /// <summary>
        /// The value is written as a quoted literal inside date(), so the time part is formatted
        /// and then dropped by SQLite.
        /// </summary>
        private static string DateTimeToSQL(DateTime datetime)
        {
            return SqliteDate("'" + datetime.ToString(SQLiteDateTimeFormat) + "'");
        }

        internal SQLiteRequestBuilder IsTrue(bool value)
        {
            return Append(value ? "( 0=0 )" : "( 0=1 )");
        }

        internal SQLiteRequestBuilder Equal(string columnName, object value)
        {
            return Append(GetEqualConditionString(columnName, value));
        }

        internal SQLiteRequestBuilder EqualOneOfMultipleValues(string columnName, List<object> values)
        {

            var conditions = values.Select(
                (value) => GetEqualConditionString(columnName, value)
                );

            return Append(" ( ").Or(conditions).Append(" ) ");

        }

        private string GetEqualConditionString(string columnName, object value)
        {
            var conditionString = "[" + columnName + "] = " + ConvertParamToSqlString(value);

            return conditionString;
        }

        /// <summary>
        /// Both the column and the bounds pass through date(), so rows are compared by calendar
        /// day; the bounds are literals, not parameters.
        /// </summary>
        internal SQLiteRequestBuilder Between(string field, DateTime startSearchDate, DateTime endSearchDate)
        {
            return Append(" " + SqliteDate("[" + field + "]") + " BETWEEN " + DateTimeToSQL(startSearchDate)
                + " AND " + DateTimeToSQL(endSearchDate) + " ");
        }

        /// <summary>
        /// The minimum is bound before the maximum, so it always gets the lower parameter index.
        /// </summary>
        internal SQLiteRequestBuilder Between(string field, double minimum, double maximum)
        {
            return Append(" [" + field + "] BETWEEN " + ConvertParamToSqlString(minimum) + " AND " + ConvertParamToSqlString(maximum));
        }

        /// <summary>
        /// In SQLite, REGEXP calls a user function named regexp, so this works only when such a
        /// function is bound to the connection.
        /// </summary>
        internal SQLiteRequestBuilder Contains(string field, string searchValue)
        {
            return Append(" [" + field + "] REGEXP " + ConvertParamToSqlString(searchValue) + " ");
        }


        internal SQLiteRequestBuilder GetNull(string field)
        {
            return Append(" [" + field + "] IS NULL ");
        }

        internal SQLiteRequestBuilder Or(IEnumerable<string> conditions = null)
        {

            return JoinConditions(" OR ", conditions);
        }

        private SQLiteRequestBuilder And(IEnumerable<string> conditions = null)
        {

            return JoinConditions(" AND ", conditions);
        }

        /// <summary>
        /// With no list, only the bare separator is written, to join conditions already in the
        /// text; with a list, each entry is put in parentheses and the entries are joined by the
        /// separator.
        /// </summary>
        private SQLiteRequestBuilder JoinConditions(string separator, IEnumerable<string> conditions)
        {
            if (conditions == null)
            {
                return Append(separator);
            }

            return Append(" " + string.Join(separator, conditions.Select(c => "(" + c + ")")) + " ");


        }



        public override string ToString()
        {
            return _queryBuilder.ToString();
        }

        /// <summary>
        /// Lets a builder be passed wherever query text is expected; Parameters still has to be
        /// handed over separately.
        /// </summary>
        public static implicit operator string(SQLiteRequestBuilder b)
        {
            return b.ToString();
        }

        /// <summary>
        /// Returns the builder so calls can be chained; no spacing is added, so each caller writes
        /// its own leading and trailing spaces.
        /// </summary>
        internal SQLiteRequestBuilder Append(string toAppend)
        {
            _queryBuilder.Append(toAppend);
            return this;
        }

        internal static SQLiteRequestBuilder GetTableInfoQuery(string tableName)
        {
            var sqliteRequestBuilder = new SQLiteRequestBuilder();

            return sqliteRequestBuilder.Append("PRAGMA table_info([" + tableName + "])");
        }
        #endregion

    }
}
