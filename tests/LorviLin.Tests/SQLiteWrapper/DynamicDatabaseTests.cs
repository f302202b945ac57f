using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using LorviLin.SQLiteWrapper;
using LorviLin.SQLiteWrapper.Migrations;
using LorviLin.SQLiteWrapper.SQLConditions;
using Xunit;

namespace LorviLin.Tests.SQLiteWrapper
{
    public class DynamicDatabaseTests : IDisposable
    {
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "LorviLinSQLite" + Guid.NewGuid().ToString("N"));

        public DynamicDatabaseTests() => Directory.CreateDirectory(_folder);

        public void Dispose()
        {
            try { Directory.Delete(_folder, true); } catch (IOException) { }
        }

        private string ConnectionString(string name = "content") => $"Data Source={Path.Combine(_folder, name + ".sqlite")}";

        /// <summary>The schema table as the tombstone library lays it out.</summary>
        private static readonly Dictionary<string, string> SchemaColumns = new Dictionary<string, string>
        {
            { "Field", ColumnType.IntegerOrText.ToSQLString() },
            { "IsFilterField", ColumnType.Boolean.ToSQLString() },
            { "OrderIndex", ColumnType.IntegerOrInfinity.ToSQLString() },
            { "FriendlyNameEn", ColumnType.Text.ToSQLString() },
            { "Type", ColumnType.Text.ToSQLString() },
            { "IsConstrained", ColumnType.Boolean.ToSQLString() },
            { "IsRequired", ColumnType.Boolean.ToSQLString() },
            { "IsEditableField", ColumnType.Boolean.ToSQLString() },
            { "DynamicFormat", ColumnType.Text.ToSQLString() },
        };

        private static readonly Column[] Columns =
        {
            new Column("ID", ColumnType.IntegerID), new Column("Name", ColumnType.Text), new Column("Amount", ColumnType.Real),
            new Column("Day", ColumnType.Date), new Column("Active", ColumnType.Boolean), new Column("Category", ColumnType.Text),
        };

        private DynamicDatabase<Column> MakeDatabase(string name = "content") =>
            new DynamicDatabase<Column>(ConnectionString(name), "Schema", "Content", SchemaColumns,
                Columns.ToDictionary(c => c.Field, c => c.Type.ToSQLString()), Columns);

        private static Dictionary<string, object> Row(string name, double? amount, DateTime? day, bool? active, string category) =>
            new Dictionary<string, object> { { "ID", null }, { "Name", name }, { "Amount", amount }, { "Day", day }, { "Active", active }, { "Category", category } };

        public static IEnumerable<object[]> Conditions => new[]
        {
            new object[] { new BaseCondition[] { new TextCondition("Name", "cafe") }, new long[] { 1, 3 } },
            new object[] { new BaseCondition[] { new NumberCondition("Amount", false, 1, 5) }, new long[] { 2 } },
            new object[] { new BaseCondition[] { new NumberCondition("Amount", true, 1, 5) }, new long[] { 2, 3 } },
            new object[] { new BaseCondition[] { new DateCondition("Day", false, new DateTime(2024, 1, 1), new DateTime(2024, 1, 31)) }, new long[] { 1 } },
            new object[] { new BaseCondition[] { new BooleanCondition("Active", false, new[] { true }) }, new long[] { 1 } },
            new object[] { new BaseCondition[] { new ConstrainedTextCondition("Category", true, new[] { "B" }) }, new long[] { 2, 3 } },
            new object[] { new BaseCondition[] { new ConstantIsTrueCondition(false) }, new long[0] },
            // Text conditions are joined by OR, and the others by AND with them.
            new object[] { new BaseCondition[] { new TextCondition("Name", "the"), new TextCondition("Category", "a"), new NumberCondition("Amount", false, 0, 100) }, new long[] { 1, 2 } },
        };

        [Theory]
        [MemberData(nameof(Conditions))]
        public void ADatabaseIsMadeFilledAndQueriedThroughEachCondition(BaseCondition[] conditions, long[] expectedIds)
        {
            using (var database = MakeDatabase())
            {
                database.InsertOrUpdate("ID", new List<Dictionary<string, object>>
                {
                    Row("Café Noël", 10.5, new DateTime(2024, 1, 10, 18, 0, 0), true, "A"),
                    Row("Thé", 3, new DateTime(2024, 2, 1), false, "B"),
                    Row("Cafe", null, null, null, null),
                });

                var rows = database.GetFilteredContentRows(conditions.ToList(), orderBy: "ID");

                Assert.Equal(expectedIds, rows.Select(r => (long)r["ID"]));
                Assert.Equal(expectedIds.Length, database.CountRows(conditions.ToList()));
            }
        }

        [Fact]
        public void TheTextSearchIgnoresCaseAccentsAndTheKindOfApostrophe()
        {
            using (var database = MakeDatabase())
            {
                database.Insert(Row("L’Été indien", null, null, null, null));
                database.Insert(Row("Lete", null, null, null, null));

                var rows = database.GetFilteredContentRows(new List<BaseCondition> { new TextCondition("Name", "l'ETE") });

                Assert.Equal(new[] { "L’Été indien" }, rows.Select(r => r["Name"]));
            }
        }

        [Fact]
        public void AnUpdateOfAnUnknownIdStopsTheWholeBatch()
        {
            using (var database = MakeDatabase())
            {
                var unknown = Row("Unknown", 1, null, null, null);
                unknown["ID"] = 42L;

                Assert.Throws<UnknownIDException>(() =>
                    database.InsertOrUpdate("ID", new List<Dictionary<string, object>> { Row("New", 2, null, null, null), unknown }));

                Assert.Equal(0, database.CountRows(null));
            }
        }

        [Fact]
        public void TheMigrationsBringAnOldDatabaseUpToDate()
        {
            // An old database: its schema table has neither IsEditableField nor DynamicFormat, and
            // its content table no creation or modification dates.
            var oldSchemaColumns = SchemaColumns.Where(c => c.Key != "IsEditableField" && c.Key != "DynamicFormat").ToDictionary(c => c.Key, c => c.Value);
            using (var old = new DynamicDatabase<Column>(ConnectionString("old"), "Schema", "Content", oldSchemaColumns,
                       new Dictionary<string, string> { { "ID", "INTEGER" }, { "Name", "TEXT" } }, new Column[0]))
            {
                old.Database.Insert("Schema", new Dictionary<string, object>
                {
                    { "Field", "Name" }, { "IsFilterField", true }, { "OrderIndex", 1 }, { "FriendlyNameEn", "Name" },
                    { "Type", "TEXT" }, { "IsConstrained", false }, { "IsRequired", false },
                });
                old.Database.Insert("Content", new Dictionary<string, object> { { "ID", 7 }, { "Name", "Old row" } });
            }

            using (var database = new DynamicDatabase<Column>(ConnectionString("old"), "Schema", "Content"))
            {
                var migrations = new List<Migration>
                {
                    new CreationModificationDateMigration<Column>(database, new Column("CreationDate", ColumnType.DateTime), new Column("LastModificationDate", ColumnType.DateTime)),
                    new AddFormatMigration<Column>(database),
                };
                Assert.All(migrations, m => Assert.True(m.IsNotUpToDate()));
                migrations.ForEach(m => m.Perform());

                Assert.All(migrations, m => Assert.False(m.IsNotUpToDate()));
                var schema = database.GetSchema();
                Assert.Equal(new[] { "Name", "CreationDate", "LastModificationDate" }, schema.Select(c => c.Field));
                Assert.True(schema[0].IsEditableField);
                Assert.Equal(ColumnType.DateTime, schema[1].Type);
                var row = database.GetByID("ID", 7);
                Assert.Equal("Old row", row["Name"]);
                Assert.Equal(row["CreationDate"], row["LastModificationDate"]);
                Assert.IsType<DateTime>(row["CreationDate"]);
            }
        }

        /// <summary>A column of the schema table, read back by position as the tombstone library does.</summary>
        public class Column : IColumnModel
        {
            public Column() { }
            public Column(string field, ColumnType type) { Field = field; FriendlyNameEn = field; Type = type; IsFilterField = true; IsEditableField = true; }

            public string Field { get; set; }
            public int OrderIndex { get; set; }
            public string FriendlyNameEn { get; set; }
            public ColumnType Type { get; private set; }
            public DynamicFormatType? DynamicFormat { get; private set; }
            public bool IsFilterField { get; private set; }
            public bool IsEditableField { get; private set; }
            public bool IsConstrained { get; private set; }
            public bool IsRequired { get; set; }

            public Dictionary<string, object> ToDictionary() => new Dictionary<string, object>
            {
                { "Field", Field }, { "IsFilterField", IsFilterField }, { "IsEditableField", IsEditableField }, { "OrderIndex", OrderIndex },
                { "FriendlyNameEn", FriendlyNameEn }, { "Type", Type.ToSQLString() }, { "IsConstrained", IsConstrained },
                { "IsRequired", IsRequired }, { "DynamicFormat", DynamicFormat?.ToFormatString() },
            };

            public void Initialize(DataRow row)
            {
                Field = (string)row.ItemArray[0];
                IsFilterField = (bool)row.ItemArray[1];
                OrderIndex = (int)(long)row.ItemArray[2];
                FriendlyNameEn = (string)row.ItemArray[3];
                Type = Enum.GetValues(typeof(ColumnType)).Cast<ColumnType>().First(t => t.ToSQLString() == (string)row.ItemArray[4]);
                IsConstrained = (bool)row.ItemArray[5];
                IsRequired = (bool)row.ItemArray[6];
                IsEditableField = (bool)row.ItemArray[7];
            }
        }
    }
}
