/*
 * Adds an IsEditableField column to a dynamic database's schema table, and creation and
 * last-modification date columns to its content table. The step counts as pending while the schema
 * table lacks IsEditableField, so that one column marks whether the whole step has run. Perform
 * first adds and fills the schema column. It then registers the two date columns as schema rows,
 * adds them to the content table and stamps every existing content row with one shared UTC time.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.SQLiteWrapper.Migrations
{
    public class CreationModificationDateMigration<T> : Migration where T : IColumnModel, new()
    {
        private const string IsEditableColumnName = "IsEditableField";
        private const string SchemaFieldColumnName = "Field";
        private readonly T _creationDateColumnModel;
        private readonly T _lastModificationDateColumnModel;
        private readonly Database _database;
        private readonly string _schemaTableName;
        private readonly string _contentTableName;

        public CreationModificationDateMigration(DynamicDatabase<T> dataBaseWrapper, T creationDateColumnModel, T lastModificationDateColumnModel)
        {
            _database = dataBaseWrapper.Database;
            _schemaTableName = dataBaseWrapper.SchemaTableName;
            _contentTableName = dataBaseWrapper.ContentTableName;
            _creationDateColumnModel = creationDateColumnModel;
            _lastModificationDateColumnModel = lastModificationDateColumnModel;
        }

        bool Migration.IsNotUpToDate()
        {
            return _database.GetTableInfo(_schemaTableName).All(col => col.Name != IsEditableColumnName);
        }

        void Migration.Perform()
        {
            _database.AddColumn(_schemaTableName, IsEditableColumnName, ColumnType.Boolean.ToSQLString());
            // Each existing schema row, found by its Field value, gets IsEditableField copied from
            // its IsFilterField; the cast expects IsFilterField to hold a boolean in every row.
            _database.SelectAll(_schemaTableName).ToList()
            .ForEach(
                row =>
                    _database.Update(_schemaTableName, SchemaFieldColumnName, row[SchemaFieldColumnName],
                        new Dictionary<string, object> { { IsEditableColumnName, (bool)row["IsFilterField"] } })
                );

            // The new schema rows carry the same Field and Type as the content columns added just
            // below, so schema and content table stay matched.
            var creationDateColumn = CreateRecord(_creationDateColumnModel);
            var lastModificationDateColumn = CreateRecord(_lastModificationDateColumnModel);
            _database.Insert(_schemaTableName, creationDateColumn);
            _database.Insert(_schemaTableName, lastModificationDateColumn);
            _database.AddColumn(_contentTableName, _creationDateColumnModel.Field, _creationDateColumnModel.Type.ToSQLString());
            _database.AddColumn(_contentTableName, _lastModificationDateColumnModel.Field, _lastModificationDateColumnModel.Type.ToSQLString());
            // The time is read once, so both date columns of every existing row hold the same
            // value.
            var now = DateTime.UtcNow;
            _database.UpdateAll(_contentTableName, new Dictionary<string, object>()
            {
                {
                    _creationDateColumnModel.Field, now
                },
                {
                    _lastModificationDateColumnModel.Field, now
                }
            });
        }

        /// <summary>
        /// Builds one schema-table row from a column model, storing Type as its SQL type text; each
        /// key must match a column name of the schema table.
        /// </summary>
        private Dictionary<string, object> CreateRecord(T columnModel)
        {
            return new Dictionary<string, object>
            {
                { SchemaFieldColumnName, columnModel.Field },
                { "IsFilterField", columnModel.IsFilterField },
                { IsEditableColumnName, columnModel.IsEditableField },
                { "OrderIndex", columnModel.OrderIndex },
                { "FriendlyNameEn", columnModel.FriendlyNameEn },
                { "Type", columnModel.Type.ToSQLString() },
                { "IsConstrained", columnModel.IsConstrained },
                { "IsRequired", columnModel.IsRequired }
            };
        }
    }
}
