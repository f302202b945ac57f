using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SQLite;
using LorviLin.SQLiteWrapper.SQLConditions;
using System.Text.RegularExpressions;

namespace LorviLin.SQLiteWrapper
{
    /// <summary>
    /// DynamicDatabase wraps a schema table and a content table.
    /// It should be the only entry point for all functions creating and opening 
    /// connections with the database.
    /// The aim is to regroup operations on database and have a common entry
    /// for building a database etc.
    /// </summary>
    public class DynamicDatabase<T> : IDynamicDatabase, IDisposable where T : IColumnModel, new()
    {
        internal readonly string SchemaTableName;
        internal readonly string ContentTableName;
        internal readonly Database Database;

        public DynamicDatabase(
            string connectionString,
            string schemaTableName,
            string contentTableName)
            : this(new Database(connectionString), schemaTableName, contentTableName)
        {
        }

        /// <summary>
        /// Creates both tables when they are missing. The schema table is seeded with defaultSchema
        /// only while it is empty.
        /// </summary>
        internal DynamicDatabase(
            string connectionString,
            string schemaTableName,
            string contentTableName,
            Dictionary<string, string> schemaTableDefaultColumnNameTypes,
            Dictionary<string, string> contentTableDefaultColumnNameTypes,
            IEnumerable<T> defaultSchema)
            : this(connectionString, schemaTableName, contentTableName)
        {
            InitializeDatabaseTablesIfNotExists(schemaTableDefaultColumnNameTypes, contentTableDefaultColumnNameTypes, defaultSchema);
        }

        /// <summary>
        /// The database is disposed with this object.
        /// </summary>
        internal DynamicDatabase(Database db, string schemaTableName, string contentTableName)
        {
            Database = db;

            SchemaTableName = schemaTableName;
            ContentTableName = contentTableName;
        }

        /// <summary>
        /// Each schema row becomes a fresh T initialized from that row. The Field values of this
        /// schema decide which content columns every read selects.
        /// </summary>
        public List<IColumnModel> GetSchema()
        {
            return
                Database
                    .SelectAll(SchemaTableName)
                    .Select(row =>
                    {
                        var column = new T();
                        column.Initialize(row);
                        return column;
                    })
                .Cast<IColumnModel>()
                .ToList();
        }

        /// <summary>
        /// Yield successive sublists of source of max size chunksize.
        /// </summary>
        /// <typeparam name="TY"></typeparam>
        /// <param name="source"></param>
        /// <param name="chunkSize"></param>
        /// <returns></returns>
        private static List<List<TY>> ChunkBy<TY>(List<TY> source, int chunkSize)
        {
            var chunkedList =  new List<List<TY>>();
            // chunkSize must be positive, since a zero step never ends the loop. 2500 ids in
            // chunks of 999 give 999, 999 and 502, and an empty source gives no chunks.
            for (int i = 0; i < source.Count; i += chunkSize)
            {
                chunkedList.Add(source.GetRange(i, Math.Min(chunkSize, source.Count - i)));
            }

            return chunkedList;
        }

        /// <summary>
        /// Get values in order of the ids specified in input list.
        /// </summary>
        /// <param name="idColumnName"></param>
        /// <param name="ids"></param>
        /// <param name="entriesColumnName"></param>
        /// <returns></returns>
        public List<object> GetEntriesByOrderedIDs(string idColumnName, List<long> ids, string entriesColumnName)
        {
            // In sqlite, the maximum number of variable for a query is 999 by default.
            // Therefore, iterate over chunk of 999 ids maximum.
            var idsChunks = ChunkBy(ids, 999);
            // Results follow the order of ids, not the order SQLite returns rows, and a repeated
            // id appears once per occurrence.
            var entries = new List<object>();
            foreach (var chunkedIds in idsChunks)
            {
                var chunckEntries = Database.GetEntriesByIds(ContentTableName, idColumnName, chunkedIds, entriesColumnName);
                // An id with no row in the table makes this lookup throw KeyNotFoundException.
                entries.AddRange(chunkedIds.Select(id => chunckEntries[id]).ToList());
            }

            return entries;
        }

        /// <summary>
        /// Get content rows and map it with the content_tables columns (schema) 
        /// through its field attribute.
        /// Encapsulate Database.GetFilteredRows overload and combine it with Mapping.MapContentResultsToSchema method.
        /// </summary>
        /// <param name="conditions"></param>
        /// <param name="columnToExclude"></param>
        /// <param name="limit"></param>
        /// <param name="orderBy"></param>
        /// <param name="ascending"></param>
        /// <returns></returns>
        public List<Dictionary<string, object>> GetFilteredContentRows(
            List<BaseCondition> conditions = null, 
            string columnToExclude = null, 
            int? limit = null, 
            string orderBy = "", 
            bool ascending = true)
        {
            // Column names come from the schema table, so content columns without a schema row are
            // never read. The list order must match the select order, because cells are mapped by
            // position.
            var columnNames = GetContentTableColumnNames().Where(c => c != columnToExclude).ToList();

            var rows = Database.GetFilteredRows(
                ContentTableName,
                columnNames,
                conditions,
                limit,
                orderBy,
                ascending);

            return MapContentResultsToSchema(rows, columnNames);
        }

        public long CountRows(List<BaseCondition> conditions)
        {
            return Database.Count(ContentTableName, conditions);
        }

        /// <summary>
        /// Encapsulate Database.InsertOrUpdate on the content table
        /// It allows us to separate queries and database generation
        /// </summary>
        /// <param name="idColumnName"></param>
        /// <param name="columnNamesToValue"></param>
        public void InsertOrUpdate(string idColumnName, List<Dictionary<string, object>> columnNamesToValue)
        {
            Database.InsertOrUpdate(ContentTableName, idColumnName, columnNamesToValue);
        }

        /// <summary>
        /// Encapsulate Database's overload Insert method
        /// </summary>
        /// <param name="columnNameToValue">dico defining cells to add, key is the column name, value is the value in the cell for that column</param>
        public void Insert(Dictionary<string, object> columnNameToValue)
        {
            Database.Insert(ContentTableName, columnNameToValue);
        }

        public void Update(string idColumnName, long id, Dictionary<string, object> dictionary)
        {
            Database.Update(ContentTableName, idColumnName, id, dictionary);
        }

        /// <summary>
        /// Encapsulate Database's DeleteRows method
        /// </summary>
        /// <param name="id">id of the row to delete</param>
        /// <param name="idColumnName"></param>
        public void DeleteEntry(string idColumnName, long id)
        {
            Database.DeleteRows(ContentTableName, idColumnName, id);
        }

        #region Database tables fields and schema management

        /// <summary>
        /// Update fields details from schema_table
        /// </summary>
        /// <param name="column">represent the field in schema_table to update</param>
        public void UpdateField(IColumnModel column)
        {
            // The schema row is found by its Field value.
            Database.Update(SchemaTableName, "Field", column.Field, column.ToDictionary());
        }

        /// <summary>
        /// Add field in content_table and schema_table
        /// </summary>
        /// <param name="column">represent the field to add to schema_table and the column to add in content_table</param>
        public void AddField(IColumnModel column)
        {
            // The content column is added before the schema row is written. With no transaction, a
            // failed insert leaves a content column with no schema row.
            Database.AddColumn(ContentTableName, column.Field, column.Type.ToSQLString());
            Database.Insert(SchemaTableName, column.ToDictionary());
        }

        /// <summary>
        /// Delete field from content_table and schema_table
        /// </summary>
        /// <param name="column">represent the field to delete in schema_table and the column to delete in content_table</param>
        public void DeleteField(IColumnModel column)
        {
            // The schema is read before its row is deleted, so it still includes the column being
            // dropped. Two schema rows with the same Field make ToDictionary throw.
            var schema = GetSchema().ToDictionary(row => row.Field, row => row.Type.ToSQLString());
            Database.DeleteColumn(ContentTableName, column.Field, schema);
            Database.DeleteRows(SchemaTableName, "Field", column.Field);
        }

        /// <summary>
        /// Get distinct values from column with name columnName in content table 
        /// filtered by the condition list conditions.
        /// </summary>
        public List<string> GetDistinctValues(string columnName, List<BaseCondition> conditions)
        {
            // Values are cast to string, so a column holding numbers or blobs throws
            // InvalidCastException.
            return Database.SelectOneColumnDistinct<string>(ContentTableName, columnName, conditions);
        }

        /// <summary>
        /// Get the minimum date of a date column.
        /// </summary>
        public DateTime GetMinDate(string dateColumnName)
        {
            // An empty table or an all-NULL column gives null. Null fails to parse and falls back
            // to the current local time, as does any text DateTime.TryParse rejects under the
            // current culture. SQLite compares the stored text, so only a sortable format such as
            // yyyy-MM-dd yields the earliest date.
            var result = DateTime.TryParse(Database.GetMinValue<string>(ContentTableName, dateColumnName), out var date)
                ? date
                : DateTime.Now;

            return result;
        }

        /// <summary>
        /// Get the maximum date of a date column.
        /// </summary>
        public DateTime GetMaxDate(string dateColumnName)
        {
            // The fallbacks and text ordering are the same as in GetMinDate.
            var result = DateTime.TryParse(Database.GetMaxValue<string>(ContentTableName, dateColumnName), out var date)
                ? date 
                : DateTime.Now;

            return result;
        }

        /// <summary>
        /// Get the minimum amount of an amount column.
        /// </summary>
        public double GetMinAmount(string amountColumnName)
        {
            // An empty table returns 0 without a query. A column that is all NULL also yields 0,
            // through default(double).
            return Database.Count(ContentTableName) == 0 
                ? 0 
                : Database.GetMinValue<double>(ContentTableName, amountColumnName);
        }

        /// <summary>
        /// Get the maximum amount of an amount column.
        /// </summary>
        public double GetMaxAmount(string amountColumnName)
        {
            // The empty-table and all-NULL cases both give 0, as in GetMinAmount.
            return Database.Count(ContentTableName) == 0
                ? 0 
                : Database.GetMaxValue<double>(ContentTableName, amountColumnName);
        }

        /// <summary>
        /// Get a new name based on friendlyName that does not appear in existing 
        /// friendly names (forbiddenNames) of columns in content or schema tables.
        /// </summary>
        /// <param name="friendlyName"></param>
        /// <param name="forbiddenNames"></param>
        /// <returns></returns>
        public string GetValidFieldName(string friendlyName, params string[] forbiddenNames)
        {
            // Only ASCII letters and digits survive, so "Prix (€)" becomes "Prix".
            friendlyName = Regex.Replace(friendlyName, @"[^A-Za-z0-9]", "");
            // A name with nothing left after stripping becomes "A".
            friendlyName = friendlyName != "" ? friendlyName : "A";
            friendlyName = ChangeFieldNameIfNeeded(forbiddenNames, friendlyName);

            return friendlyName;
        }

        /// <summary>
        /// Find the row in the table from content table that has the corresponding id in the id column. 
        /// Access only rows of active fields filetered by the schema
        /// </summary>
        /// <param name="idColumnName"></param>
        /// <param name="id">id corresponding to the row in the table that will be returned. Should be contained in the id column</param>
        /// <param name="columnToExclude"></param>
        /// <returns>
        /// dataRow with values corresponding to the values of the row in active field of the schema 
        /// and active keys in the content table
        /// </returns>
        public Dictionary<string, object> GetByID(string idColumnName, long id, string columnToExclude = null)
        {
            var columnNames = GetContentTableColumnNames().Where(c => c != columnToExclude).ToList();

            // Single throws unless exactly one row has this id.
            return MapContentResultsToSchema(Database.GetRowsWhereEqual(ContentTableName, idColumnName, id, columnNames), columnNames).Single();
        }

        public object GetValueByIDAndColumnName(string idColumnName, string columnName, long id)
        {
            var columnNames = new List<string> {columnName};

            // Single throws unless exactly one row matches, and that row holds only the requested
            // column.
            return MapContentResultsToSchema(Database.GetRowsWhereEqual(ContentTableName, idColumnName, id, columnNames), columnNames).Single().Values.Single();
        }

        #endregion

        public void Dispose()
        {
            Database.Dispose();
        }

        #region Utility functions
        /// <summary>
        /// Insert a number at the end of newFriendlyName if it already exists in forbiddenNames or schema.
        /// Recursive method until a unique friendly name is found.
        /// </summary>
        /// <param name="forbiddenNames">Column friendly names to avoid at all cost</param>
        /// <param name="originalFriendlyName">Friendly name of the column before sanitization</param>
        /// <param name="newFriendlyName">Friendly name used to query the sqlite database in order to avoid SQI injection</param>
        /// <param name="index">Number to add to newFriendlyName if it already exists in forbiddenNames of schema</param>
        /// <param name="schema">
        /// List of named value objects containing the column friendly names at index i indexed by field value.
        /// Used to test if generated column friendly name is unique.
        /// If null, initialized and filled with current schema.
        /// </param>
        /// <returns></returns>
        private string ChangeFieldNameIfNeeded(string[] forbiddenNames, string originalFriendlyName, string newFriendlyName = "", int index = 1, List<IColumnModel> schema = null)
        {
            // An empty newFriendlyName marks the first call, which tests the unsuffixed name.
            if (newFriendlyName == "") newFriendlyName = originalFriendlyName;

            schema = schema ?? GetSchema();
            // forbiddenNames is matched case-sensitively and schema fields ignoring case, so
            // "total" clashes with an existing field "Total".
            if (!forbiddenNames.Contains(newFriendlyName) && !schema.Any(field => field.Field.Equals(newFriendlyName, StringComparison.OrdinalIgnoreCase)))
            {
                return newFriendlyName;
            }

            // Suffixes go on the original name, giving "Name1", "Name2" and so on rather than
            // "Name12". The schema is loaded once and passed down, and recursion goes one level
            // deeper per taken name.
            newFriendlyName = originalFriendlyName + index;

            newFriendlyName = ChangeFieldNameIfNeeded(forbiddenNames, originalFriendlyName, newFriendlyName, index + 1, schema);
            return newFriendlyName;
        }

        /// <summary>
        /// Schema Field values double as content-table column names, in schema order.
        /// </summary>
        internal List<string> GetContentTableColumnNames()
        {
            return GetSchema().Select(c => c.Field).ToList();
        }

        /// <summary>
        /// Create the 2 tables content_table and schema_table if they don't exist.
        /// Fill schema_table with default values.
        /// </summary>
        /// <param name="schemaTableDefaultColumnNameTypes"></param>
        /// <param name="contentTableDefaultColumnNameTypes"></param>
        /// <param name="defaultSchema"></param>
        private void InitializeDatabaseTablesIfNotExists(
            Dictionary<string, string> schemaTableDefaultColumnNameTypes, 
            Dictionary<string, string> contentTableDefaultColumnNameTypes,
            IEnumerable<T> defaultSchema)
        {
            // Both tables must exist before Count reads the schema table.
            Database.CreateTableIfNotExists(SchemaTableName, schemaTableDefaultColumnNameTypes);
            Database.CreateTableIfNotExists(ContentTableName, contentTableDefaultColumnNameTypes);
            // Seeding is skipped once the schema table has any row, so reopening never duplicates
            // or overwrites the stored schema.
            if (Database.Count(SchemaTableName) != 0)
            {
                return;
            }

            foreach (var schemaRow in defaultSchema)
            {
                Database.Insert(SchemaTableName, schemaRow.ToDictionary());
            }
        }

        /// <summary>
        /// Convert rows returned by Database.GetFilteredRows to a list of KeyValuePair that their type tels their mapping in content_table.
        /// Regroup a mapping KeyValuePair[] and a content_table DataRow into a mappedContentRow dico where the key is the field attribute of the column as in content_table 
        /// </summary>
        /// <param name="rows"></param>
        /// <param name="mappingSchema">
        ///  Specifies the order of the KVP[] from the same column in the schema.
        /// </param>
        private static List<Dictionary<string, object>> MapContentResultsToSchema(IEnumerable<DataRow> rows, List<string> mappingSchema)
        {
            // The i-th name is paired with the i-th cell, so rows must come from a query that
            // selected exactly these columns in this order. Duplicate names make ToDictionary
            // throw.
            return rows.Select(row => mappingSchema.Select((fieldName, fieldIndex) => new KeyValuePair<string, object>(fieldName, ReplaceDbNullWithNull(row.ItemArray[fieldIndex])))
                                             .ToDictionary(kvp => kvp.Key, kvp => kvp.Value)
                    ).ToList();
        }

        private static object ReplaceDbNullWithNull(object data)
        {
            return data == DBNull.Value ? null : data;
        }
        #endregion
    }
}
