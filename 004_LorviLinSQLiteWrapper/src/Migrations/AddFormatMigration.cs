/*
 * Adds a text DynamicFormat column to a dynamic database's schema table. Both methods use the
 * Database and schema table name taken from the wrapper at construction. IsNotUpToDate reports the
 * step as pending while no column of the schema table has that name, and Perform then adds the
 * column with the Text SQL type.
 */
using System.Linq;

namespace LorviLin.SQLiteWrapper.Migrations
{
    public class AddFormatMigration<T> : Migration where T : IColumnModel, new()
    {
        private const string FormatColumnName = "DynamicFormat";
        private readonly Database _database;
        private readonly string _schemaTableName;

        public AddFormatMigration(DynamicDatabase<T> dataBaseWrapper)
        {
            _database = dataBaseWrapper.Database;
            _schemaTableName = dataBaseWrapper.SchemaTableName;
        }

        bool Migration.IsNotUpToDate()
        {
            return _database.GetTableInfo(_schemaTableName).All(col => col.Name != FormatColumnName);
        }

        void Migration.Perform()
        {
            _database.AddColumn(_schemaTableName, FormatColumnName, ColumnType.Text.ToSQLString());
        }
    }
}
