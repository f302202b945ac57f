using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using LorviLin.SQLiteWrapper.SQLConditions;
using LorviLin.SQLiteWrapper.Wrapper;

namespace LorviLin.SQLiteWrapper
{
    /// <summary>
    /// Database is a class dealing with data.sqlite related data
    /// </summary>
    internal class Database : IDisposable
    {
        /// <summary>
        /// SQLiteWrapper that contain opened connection
        /// </summary>
        private readonly Wrapper.SQLiteWrapper _SQLiteWrapper;

        internal Database(string connectionString)
        {
            _SQLiteWrapper = new Wrapper.SQLiteWrapper(connectionString, 5);
        }

        /// <summary>
        /// The wrapper is disposed with this object, so the caller hands over ownership.
        /// </summary>
        internal Database(Wrapper.SQLiteWrapper wrapper)
        {
            _SQLiteWrapper = wrapper;
        }

        #region Select queries

        /// <summary>
        /// Create table named tableName with columns names corresponding to keys of schemaNameAndType.
        /// The type of each column is defined by the value associated to its name in schemaNameAndType.
        /// Exactly one column shoud be of type Database.ColumnType.IntegerID.
        /// </summary>
        /// <param name="tableName">name of the table to create</param>
        /// <param name="schemaNameAndType">keys are the name of the columns to create, values is the type of each column</param>
        internal void CreateTableIfNotExists(string tableName, Dictionary<string, string> schemaNameAndType)
        {
            var createTableSql = SQLiteRequestBuilder.CreateTableIfNotExists(tableName, schemaNameAndType);
            _SQLiteWrapper.Run(createTableSql);
        }

        /// <summary>
        /// Count the number of row in the table.
        /// </summary>
        /// <param name="tablename"></param>
        /// <param name="filters"></param>
        internal long Count(string tablename, List<BaseCondition> filters = null)
        {
            var countQuery = SQLiteRequestBuilder.GetCountQuery(tablename, filters);
            // COUNT yields exactly one row, and SQLite returns its value as a 64-bit integer,
            // hence the cast to long.
            return (long)GetRows(countQuery).Single().ItemArray[0];
        }

        /// <summary>
        /// Select all rows of table
        /// </summary>
        /// <param name="tablename"></param>
        internal IEnumerable<DataRow> SelectAll(string tablename)
        {
            var selectSql = SQLiteRequestBuilder.SelectAll(tablename);

            return GetRows(selectSql);
        }

        /// <summary>
        /// Shortcut function for SQLiteWrapper.GetRows.
        /// </summary>
        internal IEnumerable<DataRow> GetFilteredRows(
            string tableName,
            List<string> columnToGet,
            List<BaseCondition> filters,
            int? limit,
            string orderBy,
            bool ascending)
        {
            var filteredQuery = SQLiteRequestBuilder.GetFilteredRowsQuery(tableName, columnToGet, filters, limit, orderBy, ascending);
            return GetRows(filteredQuery);
        }

        /// <summary>
        /// Get distinct values from one column.
        /// </summary>
        /// <typeparam name="T">Value type</typeparam>
        /// <param name="tablename"></param>
        /// <param name="column"></param>
        /// <param name="conditions"></param>
        /// <returns></returns>
        internal List<T> SelectOneColumnDistinct<T>(string tablename, string column, List<BaseCondition> conditions)
        {
            var distinctQuery = SQLiteRequestBuilder.SelectOneColumnDistinct(tablename, column, conditions);
            // NULL cells become default(T), which is null for strings. The cast throws
            // InvalidCastException when the stored type differs from T, for example an INTEGER
            // cell read as string.
            return GetRows(distinctQuery).Select(r => r.ItemArray[0] != DBNull.Value ? (T)r.ItemArray[0] : default(T)).ToList();
        }

        /// <summary>
        /// Get the minimum value of a column.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="tablename"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        internal T GetMinValue<T>(string tablename, string column)
        {
            var minQuery = SQLiteRequestBuilder.GetMinValueQuery(tablename, column);
            // MIN over an empty table or an all-NULL column still returns one row holding NULL,
            // which becomes default(T): null for strings, 0 for double.
            var result = GetRows(minQuery).Single().ItemArray[0];

            return result != DBNull.Value
                ? (T)result
                : default(T);
        }

        /// <summary>
        /// Get the maximum value of a column.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="tablename"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        internal T GetMaxValue<T>(string tablename, string column)
        {
            var maxQuery = SQLiteRequestBuilder.GetMaxValueQuery(tablename, column);
            // An empty table or an all-NULL column gives default(T), as in GetMinValue.
            var result = GetRows(maxQuery).Single().ItemArray[0];

            return result != DBNull.Value
                ? (T)result
                : default(T);
        }

        /// <summary>
        /// Get all rows from table where column equals equal
        /// </summary>
        /// <param name="tablename"></param>
        /// <param name="column"></param>
        /// <param name="equal"></param>
        /// <param name="columnsToGet"></param>
        internal IEnumerable<DataRow> GetRowsWhereEqual(string tablename, string column, object equal, List<string> columnsToGet)
        {
            // The query builder takes a list of values, so the single value is wrapped.
            var equalQuery = SQLiteRequestBuilder.GetEqualQuery(tablename, column, new List<object>{equal}, columnsToGet);

            return GetRows(equalQuery);
        }

        /// <summary>
        /// Get value in columnToGet in table tablename at rows where idsColumn equals id
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="idsColumn"></param>
        /// <param name="ids"></param>
        /// <param name="columnToGet"></param>
        internal Dictionary<long, object> GetEntriesByIds(
            string tableName, 
            string idsColumn, 
            List<long> ids, 
            string columnToGet)
        {
            // An empty id list returns at once instead of building a query with no values.
            if (!ids.Any()) return new Dictionary<long, object>();
            var getQuery = SQLiteRequestBuilder.GetEntrisByConditionQuery(tableName, idsColumn, ids.Cast<object>().ToList(), columnToGet);

            // The first selected cell is the id and the second is the value. Ids with no row are
            // simply absent, and NULL cells become null.
            return GetRows(getQuery).ToDictionary(
                dataRow => (long) dataRow.ItemArray[0],
                dataRow => dataRow.ItemArray[1] != DBNull.Value ? dataRow.ItemArray[1] : null);
        }

        #endregion

        #region Insertion/Update queries

        /// <summary>
        /// Insert rows defined by each key,value pair of the dictionaries contained in columnNamesToValuesList to the table defined by tableName. 
        /// If there is already a row with the same value as one of pair where pair.key equals conditionColumn, 
        /// the row is updated rather than inserted.
        /// </summary>
        /// <param name="tableName">targeted table</param>
        /// <param name="conditionColumn">name of the column on which to search to differentiate between Insert and Update</param>
        /// <param name="columnNamesToValuesList">
        ///  list of dictionary containing values to add.
        ///  Each item of a list is a line where each pair key, value corresponds to a cell
        /// </param>
        internal void InsertOrUpdate(string tableName, string conditionColumn, List<Dictionary<string, object>> columnNamesToValuesList)
        {
            // All rows of the batch share one transaction. An exception such as UnknownIDException
            // leaves Commit unreached, and disposing the uncommitted transaction rolls back every
            // row already written.
            using (var transaction = _SQLiteWrapper.BeginTransaction())
            {
                foreach (var columnNamesToValues in columnNamesToValuesList)
                {
                    // Every dictionary must contain conditionColumn, otherwise the indexer throws
                    // KeyNotFoundException.
                    var id = columnNamesToValues[conditionColumn];
                    // if id is null
                    if (id == null)
                    {
                        // A null id marks a new row, which is inserted with the given values.
                        var query = SQLiteRequestBuilder.GetInsertQueryWithParameters(tableName, columnNamesToValues);
                        _SQLiteWrapper.Run(query, query.Parameters.ToArray());
                    }
                    else
                    {
                        // An UPDATE on an unknown id would change nothing and report no error.
                        // This check turns it into an exception that aborts the whole batch.
                        ThrowIfUnknownID(tableName, conditionColumn, columnNamesToValuesList, columnNamesToValues);

                        var query = SQLiteRequestBuilder.GetUpdateQueryWithParameters(tableName, conditionColumn, id, columnNamesToValues);
                        _SQLiteWrapper.Run(query, query.Parameters.ToArray());
                    }
                }
                transaction.Commit();
            }
        }

        /// <summary>
        /// Throws UnknownIDException with the entry's 1-based position in the batch when no row has
        /// its id.
        /// </summary>
        private void ThrowIfUnknownID(
            string tableName, 
            string idColumn,
            List<Dictionary<string, object>> columnNamesToValuesList, 
            Dictionary<string, object> columnNamesToValues)
        {
            var id = columnNamesToValues[idColumn];
            var doExists = GetRowsWhereEqual(tableName, idColumn, id, columnNamesToValues.Keys.ToList()).Any();

            if (doExists) return;

            // Counts the entries before the first one holding this id and adds one, so the third
            // entry gives 3.
            var currentRowNumber = columnNamesToValuesList.TakeWhile(dico => dico[idColumn] != id).Count() + 1;

            throw new UnknownIDException(id, currentRowNumber);
        }

        /// <summary>
        /// Insert a row defined by the key, value pair of the dictionary in the table "tableName". 
        /// Key should be name of table's columns and value the cells values.
        /// </summary>
        /// <param name="tableName">targeted table</param>
        /// <param name="columnNamesToValues">Dictionary containing all the values to add to the database</param>
        internal void Insert(string tableName, Dictionary<string, object> columnNamesToValues)
        {
            var insertQuery = SQLiteRequestBuilder.GetInsertQueryWithParameters(tableName, columnNamesToValues);
            _SQLiteWrapper.Run(insertQuery, insertQuery.Parameters.ToArray());
        }

        /// <summary>
        /// Update specific rows in the table named tableName
        /// If there is already a row with the same value as one of pair where pair.key equals conditionColumn, 
        /// the row is updated rather than inserted.
        /// </summary>
        /// <param name="tableName">targeted table</param>
        /// <param name="conditionColumn">name of the column on which to search to update the table</param>
        /// <param name="equal">value of each rows on which to update the table on conditionColumn equals equal</param>
        /// <param name="columnNamesToValues">
        ///  list of dictionary containing values to add.
        ///  Each item of a list is a line where each pair key, value corresponds to a cell
        /// </param>
        internal void Update(string tableName, string conditionColumn, object equal, Dictionary<string, object> columnNamesToValues)
        {
            // Every row whose conditionColumn equals equal is updated. When none matches, nothing
            // changes and no error is raised.
            var updateQuery = SQLiteRequestBuilder.GetUpdateQueryWithParameters(tableName, conditionColumn, equal, columnNamesToValues);
            _SQLiteWrapper.Run(updateQuery, updateQuery.Parameters.ToArray());
        }

        /// <summary>
        /// Update the table named tableName without conditions
        /// Every rows are updated with the values defined in the dictionary
        /// </summary>
        /// <param name="tableName">targeted table</param>
        /// <param name="columnNamesToValues">Dictionary containing all the values to add to the database</param>
        internal void UpdateAll(string tableName, Dictionary<string, object> columnNamesToValues)
        {
            // No condition is applied, so every row receives the same values.
            var updateQuery = SQLiteRequestBuilder.GetUpdateQueryWithParameters(tableName, columnNamesToValues);
            _SQLiteWrapper.Run(updateQuery, updateQuery.Parameters.ToArray());
        }

        /// <summary>
        /// Add a column of a specific type to the specified table 
        /// and fill the empty rows with the specified default value
        /// </summary>
        /// <param name="tableName">targeted table</param>
        /// <param name="nameOfColumnToAdd"></param>
        /// <param name="type">
        /// Name of the SQLite inner type corresponding to the column to add
        /// See https://www.sqlite.org/lang_createtable.html for more details on the available types
        /// </param>
        internal void AddColumn(string tableName, string nameOfColumnToAdd, string type)
        {
            var addColumnQuery = SQLiteRequestBuilder.GetAddColumnQueryWithParameters(tableName, nameOfColumnToAdd, type);
            _SQLiteWrapper.Run(addColumnQuery, addColumnQuery.Parameters.ToArray());
        }

        #endregion

        #region Deletion queries

        /// <summary>
        /// Delete a specific column from the table.
        /// All values in the column are lost forever.
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="columnToDelete"></param>
        /// <param name="completeSchema"></param>
        internal void DeleteColumn(string tableName, string columnToDelete, Dictionary<string, string> completeSchema)
        {
            var deleteColumnQuery = SQLiteRequestBuilder.GetDropColumnQuery(tableName, columnToDelete, completeSchema);
            _SQLiteWrapper.Run(deleteColumnQuery);
        }

        /// <summary>
        /// Delete all rows in the specifed table where column is equal to the parameter equal.
        /// </summary>
        /// <param name="tableName">targeted table</param>
        /// <param name="column"></param>
        /// <param name="equal"></param>
        internal void DeleteRows(string tableName, string column, object equal)
        {
            var deleteQuery = SQLiteRequestBuilder.GetDeleteRowsQueryWithParameters(tableName, column, equal);
            _SQLiteWrapper.Run(deleteQuery, deleteQuery.Parameters.ToArray());
        }
        #endregion

        #region Pragma queries

        /// <summary>
        /// Returns one ColumnInfo per column of the table, in the order the query returns them.
        /// </summary>
        internal List<ColumnInfo> GetTableInfo(string tableName)
        {
            var tableInfoQuery = SQLiteRequestBuilder.GetTableInfoQuery(tableName);
            return GetRows(tableInfoQuery).Select(row => new ColumnInfo(row.ItemArray)).ToList();
        }

        /// <summary>
        /// Utility function because all queries in Database end by running the query and returning the resutl table
        /// </summary>
        /// <returns>DataTable corresponding to the result of the query</returns>
        private IEnumerable<DataRow> GetRows(SQLiteRequestBuilder query)
        {
            using (var result = _SQLiteWrapper.GetInTable(query, query.Parameters.ToArray()))
            {
                return result.Rows.OfType<DataRow>();
            }
        }

        #endregion

        #region IDisposable Support
        public void Dispose()
        {
            _SQLiteWrapper.Dispose();
        }
        #endregion

        internal class ColumnInfo
        {
            internal readonly long ID;
            internal readonly string Name;
            internal readonly string Type;
            internal readonly bool IsNotNull;
            internal readonly object DefaultValue;
            internal readonly bool IsPrimaryKey;

            /// <summary>
            /// The cells follow SQLite's table_info layout: cid, name, type, notnull, dflt_value,
            /// pk. IsNotNull and IsPrimaryKey are true only for a stored value of 1.
            /// </summary>
            internal ColumnInfo(object[] tableInfoItemArray)
            {
                ID = (long)tableInfoItemArray[0];
                Name = (string)tableInfoItemArray[1];
                Type = (string)tableInfoItemArray[2];
                IsNotNull = (long)tableInfoItemArray[3] == 1;
                DefaultValue = tableInfoItemArray[4];
                IsPrimaryKey = (long)tableInfoItemArray[5] == 1;
            }

            /// <summary>
            /// ID, the column position, is ignored, so the same column at another position compares
            /// equal. A null or non-ColumnInfo argument throws inside the try and yields false.
            /// </summary>
            public override bool Equals(object obj)
            {
                try
                {
                    var other = (ColumnInfo)obj;

                    return Name == other.Name
                        && Type == other.Type
                        && IsNotNull == other.IsNotNull
                        && DefaultValue == other.DefaultValue
                        && IsPrimaryKey == other.IsPrimaryKey;
                }
                catch
                {
                    return false;
                }
            }

            /// <summary>
            /// The hash covers only fields that Equals compares, so equal instances hash alike.
            /// </summary>
            public override int GetHashCode()
            {
                return Name.GetHashCode()
                    ^ Type.GetHashCode()
                    ^ IsNotNull.GetHashCode()
                    ^ IsPrimaryKey.GetHashCode();
            }
        }
    }
}
