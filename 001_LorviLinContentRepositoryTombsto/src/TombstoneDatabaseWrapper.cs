/*
 * Wraps a DynamicDatabase bound to a "Schema" table and a "Tombstones" table, and exposes it as
 * IDynamicDatabase. Most members forward their arguments unchanged. The wrapper adds a synthetic
 * "Database" column to every schema it reports, reserves that name when new field names are
 * validated, and runs schema migrations on request. Static column-type maps and ColumnModel lists
 * describe the default tables, and Dispose releases the underlying database.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.ContentRepository.DataBaseModel;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.SQLiteWrapper;
using LorviLin.SQLiteWrapper.Migrations;
using LorviLin.SQLiteWrapper.SQLConditions;

namespace LorviLin.ContentRepository.Tombstone
{
    internal class TombstoneDatabaseWrapper : IDynamicDatabase
    {
        /// <summary>
        /// Created once in the constructor and owned by this instance; all reads and writes go
        /// through it.
        /// </summary>
        private DynamicDatabase<ColumnModel> DataBaseWrapper { get; }
        private string DatabaseName { get; }
        /// <summary>
        /// Table names handed to DynamicDatabase in the constructor; the schema table's columns are
        /// listed in SchemaTableDefaultColumnNameTypes and the content table's in
        /// ContentTableDefaultColumnNameTypes.
        /// </summary>
        private const string SchemaTableName = "Schema";
        private const string ContentTableName = "Tombstones";
        /// <summary>
        /// Internal, so other types in the assembly share these names, which appear both as keys in
        /// ContentTableDefaultColumnNameTypes and as fields in DefaultSchema.
        /// </summary>
        internal const string NameColumnName = "Nom";
        internal const string DateColumnName = "Date";

        /// <summary>
        /// SQL column types for the content table, keyed by column name and built with
        /// ColumnType.ToSQLString(); its seven keys are the fields DefaultSchema lists.
        /// </summary>
        internal static readonly Dictionary<string, string> ContentTableDefaultColumnNameTypes = new Dictionary<string, string>
        {
            {"ID", ColumnType.IntegerID.ToSQLString()},
            {NameColumnName, ColumnType.Text.ToSQLString()},
            {DateColumnName, ColumnType.DateTime.ToSQLString()},
            {"Shape", ColumnType.Blob.ToSQLString()},
            {"ShapePreview", ColumnType.Blob.ToSQLString()},
            {"CreationDate", ColumnType.DateTime.ToSQLString()},
            {"LastModificationDate", ColumnType.DateTime.ToSQLString()},
        };

        /// <summary>
        /// SQL column types for the schema table itself; eight of the names match ColumnModel
        /// constructor parameters (field, isFilterField, isEditableField, orderIndex,
        /// friendlyNameEn, type, isConstrained, isRequired), and DynamicFormat is a ninth column
        /// those constructor calls never set.
        /// </summary>
        internal static readonly Dictionary<string, string> SchemaTableDefaultColumnNameTypes =  new Dictionary<string, string>
        {
            {"Field", ColumnType.IntegerOrText.ToSQLString()},
            {"IsFilterField", ColumnType.Boolean.ToSQLString()},
            {"OrderIndex", ColumnType.IntegerOrInfinity.ToSQLString()},
            {"FriendlyNameEn", ColumnType.Text.ToSQLString()},
            {"Type", ColumnType.Text.ToSQLString()},
            {"IsConstrained", ColumnType.Boolean.ToSQLString()},
            {"IsRequired", ColumnType.Boolean.ToSQLString()},
            {"IsEditableField", ColumnType.Boolean.ToSQLString()},
            {"DynamicFormat", ColumnType.Text.ToSQLString()}
        };
        
        /// <summary>
        /// The same two instances sit in DefaultSchema and are passed to
        /// CreationModificationDateMigration. Both describe the date columns identically: filter
        /// fields, not editable, required, order index 0 and an empty friendly name.
        /// </summary>
        internal static readonly ColumnModel CreationDateColumnModel = new ColumnModel("CreationDate", isFilterField: true, isEditableField: false, orderIndex: 0, friendlyNameEn: "", type: ColumnType.DateTime, isConstrained: false, isRequired: true);
        internal static readonly ColumnModel LastModificationDateColumnModel = new ColumnModel("LastModificationDate", isFilterField: true, isEditableField: false, orderIndex: 0, friendlyNameEn: "", type: ColumnType.DateTime, isConstrained: false, isRequired: true);

        /// <summary>
        /// "Nom" and "Date" are the editable filter fields, with order indexes 1 and 2. Every other
        /// default column has index 0.
        /// </summary>
        internal static readonly List<ColumnModel> DefaultSchema = new List<ColumnModel>
        {
            new ColumnModel(field:"ID", isFilterField: false, isEditableField: false, orderIndex: 0, friendlyNameEn: "ID", type: ColumnType.Integer, isConstrained: false, isRequired: true),
            new ColumnModel(field: NameColumnName, isFilterField: true, isEditableField: true, orderIndex: 1, friendlyNameEn: NameColumnName, type: ColumnType.Text, isConstrained: false, isRequired: true),
            new ColumnModel(field: DateColumnName, isFilterField: true, isEditableField: true, orderIndex: 2, friendlyNameEn: DateColumnName, type: ColumnType.DateTime, isConstrained: false, isRequired: true),
            new ColumnModel(field:"Shape", isFilterField: false, isEditableField: false, orderIndex: 0, friendlyNameEn: "Shape", type: ColumnType.Blob, isConstrained: false, isRequired: true),
            new ColumnModel(field:"ShapePreview", isFilterField: false, isEditableField: false, orderIndex: 0, friendlyNameEn: "ShapePreview", type: ColumnType.Blob, isConstrained: false, isRequired: true),
            CreationDateColumnModel,
            LastModificationDateColumnModel,
        };

        /// <summary>
        /// The constructor runs no migrations; callers invoke PerformDBMigrations separately.
        /// </summary>
        public TombstoneDatabaseWrapper(string connectionString, string databaseName)
        {
            DatabaseName = databaseName;
            DataBaseWrapper = new DynamicDatabase<ColumnModel>(connectionString, SchemaTableName, ContentTableName);
        }

        /// <summary>
        /// Builds a ConstrainedText field named "Database" whose last argument is DatabaseName,
        /// wrapped in a ColumnModel. GetSchema is its only caller, so this column is appended to
        /// reported schemas and is never passed to AddField here.
        /// </summary>
        private ColumnModel GetDatabaseColumnModel()
        {
            var database = new Field("Database", "Database", FieldType.ConstrainedText, true, false, true, DatabaseName);
            return new ColumnModel(database, true, 0);
        }

        public void PerformDBMigrations()
        {
            // Migrations run in list order, so the creation/modification-date migration is checked
            // and applied before the format migration.
            var migrationActions = new List<Migration>
            {
                new CreationModificationDateMigration<ColumnModel>(DataBaseWrapper, CreationDateColumnModel, LastModificationDateColumnModel),
                new AddFormatMigration<ColumnModel>(DataBaseWrapper)
            };

            foreach (var migration in migrationActions)
            {
                // IsNotUpToDate guards each Perform, so calling this method again applies only the
                // migrations that still report being out of date.
                if (migration.IsNotUpToDate())
                    migration.Perform();
            }
        }

        public List<IColumnModel> GetSchema()
        {
            var originalSchema = DataBaseWrapper.GetSchema();
            // A new Database column is built on every call and added last; for example, a stored
            // schema of 7 columns comes back with 8 entries.
            originalSchema.Add(GetDatabaseColumnModel());
            return originalSchema;
        }

        /// <summary>
        /// Apart from GetSchema and GetValidFieldName, every data member below passes its arguments
        /// unchanged to DataBaseWrapper and returns its result.
        /// </summary>
        public List<object> GetEntriesByOrderedIDs(string idColumnName, List<long> ids, string entriesColumnName)
        {
            return DataBaseWrapper.GetEntriesByOrderedIDs(idColumnName, ids, entriesColumnName);
        }

        /// <summary>
        /// The defaults mean no conditions, no excluded column, no row limit, an empty orderBy and
        /// ascending order, all passed through as given.
        /// </summary>
        public List<Dictionary<string, object>> GetFilteredContentRows(List<BaseCondition> conditions = null, string columnToExclude = null, int? limit = null, string orderBy = "", bool ascending = true)
        {
            return DataBaseWrapper.GetFilteredContentRows(conditions, columnToExclude, limit, orderBy, ascending);
        }

        public long CountRows(List<BaseCondition> conditions)
        {
            return DataBaseWrapper.CountRows(conditions);
        }

        public void InsertOrUpdate(string idColumnName, List<Dictionary<string, object>> columnNamesToValue)
        {
           DataBaseWrapper.InsertOrUpdate(idColumnName, columnNamesToValue);
        }

        public void Insert(Dictionary<string, object> columnNameToValue)
        {
            DataBaseWrapper.Insert(columnNameToValue);
        }

        public void Update(string idColumnName, long id, Dictionary<string, object> dictionary)
        {
            DataBaseWrapper.Update(idColumnName, id, dictionary);
        }

        public void DeleteEntry(string idColumnName, long id)
        {
            DataBaseWrapper.DeleteEntry(idColumnName, id);
        }

        public void UpdateField(IColumnModel column)
        {
            DataBaseWrapper.UpdateField(column);
        }

        public void AddField(IColumnModel column)
        {
            DataBaseWrapper.AddField(column);
        }

        public void DeleteField(IColumnModel column)
        {
            DataBaseWrapper.DeleteField(column);
        }

        public List<string> GetDistinctValues(string columnName, List<BaseCondition> conditions)
        {
            return DataBaseWrapper.GetDistinctValues(columnName, conditions);
        }

        public System.DateTime GetMinDate(string dateColumnName)
        {
            return DataBaseWrapper.GetMinDate(dateColumnName);
        }

        public System.DateTime GetMaxDate(string dateColumnName)
        {
            return DataBaseWrapper.GetMaxDate(dateColumnName);
        }

        public double GetMinAmount(string amountColumnName)
        {
            return DataBaseWrapper.GetMinAmount(amountColumnName);
        }

        public double GetMaxAmount(string amountColumnName)
        {
            return DataBaseWrapper.GetMaxAmount(amountColumnName);
        }

        public string GetValidFieldName(string friendlyName, params string[] forbiddenNames)
        {
            // The Union adds "Database", so a new field cannot take the name of the column
            // GetDatabaseColumnModel reports. It also drops duplicates under case-sensitive string
            // equality: ("Nom", "Nom") becomes ["Nom", "Database"].
            forbiddenNames = forbiddenNames.Union(new[] {"Database"}).ToArray();
            return DataBaseWrapper.GetValidFieldName(friendlyName, forbiddenNames);
        }

        public Dictionary<string, object> GetByID(string idColumnName, long id, string columnToExclude = null)
        {
            return DataBaseWrapper.GetByID(idColumnName, id, columnToExclude);
        }

        public object GetValueByIDAndColumnName(string idColumnName, string columnName, long id)
        {
            return DataBaseWrapper.GetValueByIDAndColumnName(idColumnName, columnName,id);
        }
        
        /// <summary>
        /// Releases the DynamicDatabase created in the constructor.
        /// </summary>
        public void Dispose()
        {
            DataBaseWrapper.Dispose();
        }
    }
}
