/*
 * Wraps one SQLite tombstone database behind an IDynamicDatabase and exposes its schema-driven
 * fields, filters, searches and edits. No method caches the schema: each call reads it again
 * through GetSchema, and the filter methods narrow it to filter columns and wrap each one in a
 * Field tagged with DatabaseName. Searches and counts turn active filters and a search string into
 * conditions through ConditionBuilder, query the rows, and map each row to a PreviewTombstone.
 * "Database" is a pseudo-field whose only value is this repository's name, and it is never used as
 * a sort column. Batch writes check required editable fields before anything is written, then read
 * creation dates back from the database.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;
using LorviLin.ContentRepository.DataBaseModel;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.FilteringModel.Comparers;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;
using LorviLin.SQLiteWrapper;
using LorviLin.SQLiteWrapper.SQLConditions;
using static System.String;

namespace LorviLin.ContentRepository.Tombstone
{
    internal class TombstoneLocalRepository : IDisposable
    {
        private IDynamicDatabase DatabaseWrapper { get; }
        private string DatabaseName { get; }

        internal TombstoneLocalRepository(string fullName, string name)
        {
            // Fails before any wrapper is built or any migration runs when the file is missing.
            if (!File.Exists(fullName))
            {
                throw new Exception(fullName + " does not exist");
            }

            DatabaseName = name;
            var db = new TombstoneDatabaseWrapper("Data Source=" + fullName, name);
            // Migrations run before the wrapper is stored, so every later call sees the migrated
            // schema.
            db.PerformDBMigrations();

            DatabaseWrapper = db;
        }

        /// <summary>
        /// Uses an existing database without a file check or migration. The name is fixed to
        /// "Tests", which then becomes the Database pseudo-field value and the database part of
        /// each TombstoneID.
        /// </summary>
        internal TombstoneLocalRepository(IDynamicDatabase db)
        {
            DatabaseWrapper = db;
            DatabaseName = "Tests";
        }

        internal List<IColumnModel> GetSchema()
        {
            return DatabaseWrapper.GetSchema();
        }

        internal List<IFieldID> GetFields()
        {
            // Covers every column, not only the filter columns.
            return GetSchema().Select(columnModel => new Field(columnModel, DatabaseName)).Cast<IFieldID>().ToList();
        }

        private List<IColumnModel> GetFilterColumnModels()
        {
            return GetSchema().Where(s => s.IsFilterField).ToList();
        }

        internal List<IField> GetOrderedFilterFields()
        {
            return GetFilterColumnModels().OrderBy(columnModel => columnModel.OrderIndex)
                                          .Select(columnModel => new Field(columnModel, DatabaseName))
                                          .Cast<IField>().ToList();
        }

        internal List<IFilter> GetOrderedFilters(List<IFilter> activeFilters = null)
        {
            // Sort keys: the Database column first (true sorts before false under descending),
            // then editable before non-editable columns, then by OrderIndex.
            return GetFilterColumnModels().OrderByDescending(columnModel => columnModel.Field == "Database")
                                          .ThenByDescending(columnModel => columnModel.IsEditableField)
                                          .ThenBy(columnModel => columnModel.OrderIndex)
                                          .Select(columnModel =>
                                           {
                                               var field = new Field(columnModel, DatabaseName);
                                               // Drops the filter on this same field, so each
                                               // field's possible values depend only on the other
                                               // active filters. For example, with filters on A and
                                               // B, A's values are computed under B's condition
                                               // alone. A null activeFilters stays null here.
                                               var currentActiveFilters = activeFilters?.Where(filter => !DefaultFieldComparer.Equals(filter.Field, field)).ToList();

                                               List<BaseCondition> conditions = BuildConditions(currentActiveFilters, null);
                                               return new Filter(field, GetPossibleValues(field, conditions));
                                           })
                                          .Cast<IFilter>().ToList();
        }

        private PossibleValues.IMergeable GetPossibleValues(IField field, List<BaseCondition> conditions)
        {
            // The Database pseudo-field has exactly one value, this repository's name, and needs
            // no query.
            if (field.Name == "Database")
            {
                return new PossibleValues.ConstrainedTextPossibleValues(new List<string>(1) { DatabaseName });
            }

            switch (field.Type)
            {
                case FieldType.ConstrainedText:
                    return new PossibleValues.ConstrainedTextPossibleValues(DatabaseWrapper.GetDistinctValues(field.Name, conditions));

                // Numeric and date ranges ignore the conditions and take min and max over the
                // whole column.
                case FieldType.Double:
                    return new PossibleValues.DoublePossibleValues(DatabaseWrapper.GetMinAmount(field.Name), DatabaseWrapper.GetMaxAmount(field.Name));

                case FieldType.Date:
                    return new PossibleValues.DatePossibleValues(DatabaseWrapper.GetMinDate(field.Name), DatabaseWrapper.GetMaxDate(field.Name));

                case FieldType.Text:
                case FieldType.Boolean:
                case FieldType.Unsupported:
                case FieldType.ImagePath:
                    return null;

                default:
                    // Any FieldType value not listed above throws.
                    throw new InvalidEnumArgumentException(field.Type.ToString());
            }
        }

        internal void InsertOrUpdate(List<InsertOrUpdateTombstone> tombstones)
        {
            // The whole batch is checked before the write, so one invalid tombstone stops the
            // batch and nothing is written.
            ThrowIfSomeRequiredFieldsAreMissing(tombstones);

            DatabaseWrapper.InsertOrUpdate("ID", tombstones.Select(t => t.ToDatabaseDictionnary()).ToList());

            // Runs after the write, so the creation dates come from the stored rows. Tombstones
            // with a null Id are left unchanged.
            this.UpdateInsertOrUpdateTombstonesCreationDate(tombstones);
        }

        private void UpdateInsertOrUpdateTombstonesCreationDate(List<InsertOrUpdateTombstone> tombstones)
        {
            foreach (var tombstone in tombstones)
            {
                if (tombstone.Id != null)
                {
                    tombstone.CreationDate = this.GetCreationDateById(tombstone.Id.Value);
                }
            }
        }

        private DateTime GetCreationDateById(long tombstoneId)
        {
            // The cast throws if the stored value is null or is not a DateTime.
            return (DateTime)this.DatabaseWrapper.GetValueByIDAndColumnName("ID", "CreationDate", tombstoneId);
        }


        private void ThrowIfSomeRequiredFieldsAreMissing(IEnumerable<InsertOrUpdateTombstone> tombstones)
        {
            // The counter is pre-incremented, so the first tombstone is reported as number 1.
            var tombestoneNumber = 0;
            foreach (var tombstone in tombstones)
            {
                ThrowIfSomeRequiredFieldsAreMissing(tombstone, ++tombestoneNumber);
            }
        }

        private void ThrowIfSomeRequiredFieldsAreMissing(InsertOrUpdateTombstone tombstone, int tombstoneNumber)
        {
            // Only columns that are both required and editable are checked. The tombstone's
            // dictionary is rebuilt for each column tested.
            List<IColumnModel> missingRequiredFields = GetSchema().Where(rf => rf.IsRequired && rf.IsEditableField && FieldIsMissingOrNull(tombstone.ToDatabaseDictionnary(), rf.Field)).ToList();

            if (!missingRequiredFields.Any())
            {
                return;
            }

            var missingRequiredFriendlyNames = missingRequiredFields.Select(rf => rf.FriendlyNameEn).ToList();

            throw new MissingRequiredFieldsException(tombstoneNumber, missingRequiredFriendlyNames);
        }

        private static bool FieldIsMissingOrNull(IReadOnlyDictionary<string, object> dictionary, string requiredField)
        {
            // A missing key, a null value, or a value whose string form is empty or whitespace all
            // count as missing. For example, "  " is missing but 0 is not.
            return !dictionary.ContainsKey(requiredField) || dictionary[requiredField] == null || IsNullOrWhiteSpace(dictionary[requiredField].ToString());
        }

        internal void Add(InsertOrUpdateTombstone tombstone)
        {
            DatabaseWrapper.Insert(tombstone.ToDatabaseDictionnary());
        }

        internal void Update(InsertOrUpdateTombstone tombstone)
        {
            // Id.Value throws when Id is null.
            DatabaseWrapper.Update("ID", tombstone.Id.Value, tombstone.ToDatabaseDictionnary());
        }

        internal void DeleteTombstone(long id)
        {
            DatabaseWrapper.DeleteEntry("ID", id);
        }

        internal void AddNewField(string friendlyName, FieldType type, bool isRequired)
        {
            // The column name comes from the wrapper's GetValidFieldName, and the friendly name is
            // kept as given.
            var field = new Field(DatabaseWrapper.GetValidFieldName(friendlyName), friendlyName, type, isRequired, true, true, DatabaseName);
            List<IColumnModel> schema = GetSchema();

            // The new column goes after the highest OrderIndex. For example, a maximum of 4 gives
            // 5, and an empty schema gives 1.
            int maxIndex = schema.Any() ? schema.Max(c => c.OrderIndex) : 0;
            IColumnModel columnModel = new ColumnModel(field, true, maxIndex + 1);
            DatabaseWrapper.AddField(columnModel);
        }

        internal void EditField(IFieldID field, string newFriendlyName, bool isRequired)
        {
            // Looks only among filter columns. When no column matches, the result is null and the
            // next line throws.
            IColumnModel columnModel = TryGetColumnModel(field);

            columnModel.FriendlyNameEn = newFriendlyName;
            columnModel.IsRequired = isRequired;

            DatabaseWrapper.UpdateField(columnModel);
        }

        private IColumnModel TryGetColumnModel(IFieldID field, List<IColumnModel> schema = null)
        {
            // Maps each column to a Field key and picks the key that DefaultFieldComparer matches.
            // SingleOrDefault throws if several match, and yields a null Value when none does.
            return (schema ?? GetFilterColumnModels()).ToDictionary(columnModel => new Field(columnModel, DatabaseName), columnModel => columnModel).SingleOrDefault(kvp => DefaultFieldComparer.Equals(kvp.Key, field)).Value;
        }

        internal void DeleteField(IFieldID field)
        {
            IColumnModel columnModel = TryGetColumnModel(field);
            DatabaseWrapper.DeleteField(columnModel);
        }

        internal void MoveField(IList<IField> fields, IField field, IField previousField)
        {
            // A previousField of null, or one not in the list (IndexOf gives -1, plus 1 is 0),
            // moves the field to the front.
            int currentPosition = fields.IndexOf(field);
            int newPosition = previousField == null ? 0 : fields.IndexOf(previousField) + 1;

            if (currentPosition > newPosition)
            {
                // Moving earlier removes first and then inserts. For example, moving D after A in
                // [A,B,C,D] gives current 3 and new 1: [A,B,C], then [A,D,B,C].
                fields.Remove(field);
                fields.Insert(newPosition, field);
            }
            else
            {
                // Moving later inserts first, because newPosition was computed on the list that
                // still holds the field; Remove then drops the first, original occurrence. For
                // example, moving A after C: [A,B,C,A,D], then [B,C,A,D].
                fields.Insert(newPosition, field);
                fields.Remove(field);
            }

            UpdateFieldsOrder(fields);
        }

        internal void UpdateFieldsOrder(IEnumerable<IField> orderedFields)
        {
            List<IColumnModel> schema = GetFilterColumnModels();
            // Non-editable fields are skipped and use no index, so the editable fields get 1, 2, 3
            // in list order. The schema is read once and passed to each lookup.
            var orderIndex = 0;

            foreach (IField field in orderedFields)
            {
                if (!field.IsEditable)
                {
                    continue;
                }

                orderIndex++;
                IColumnModel columnModel = TryGetColumnModel(field, schema);

                columnModel.OrderIndex = orderIndex;
                DatabaseWrapper.UpdateField(columnModel);
            }
        }

        internal bool HasDynamicField()
        {
            // True when any column, filter or not, has a DynamicFormat.
            return GetSchema().Any(rf => rf.DynamicFormat != null);
        }

        internal List<byte[]> GetTombstoneShapesFromOrderedIDs(List<long> ids)
        {
            // A null or empty list returns an empty list without a query. The cast throws if an
            // entry is not a byte array.
            if (ids != null && ids.Count > 0)
            {
                return DatabaseWrapper.GetEntriesByOrderedIDs("ID", ids, "Shape").Cast<byte[]>().ToList();
            }

            return new List<byte[]>();
        }

        internal PreviewTombstone GetTombstonePreviewById(long id)
        {
            List<IField> filterFields = GetOrderedFilterFields();

            Dictionary<string, object> dataBaseRow = GetById(id);

            return CreateTombstonePreview(dataBaseRow, filterFields);
        }

        private Dictionary<string, object> GetById(long id)
        {
            return DatabaseWrapper.GetByID("ID", id, "Shape");
        }

        internal List<PreviewTombstone> SearchAndFilter(List<IFilter> activeFilters = null, string searchString = null, int? limit = null, IFilter sortFilter = null, bool ascending = true)
        {
            List<BaseCondition> conditions = BuildConditions(activeFilters, searchString);

            return GetTombstonePreviews(conditions, limit, sortFilter, ascending);
        }

        internal long CountTombstones(List<IFilter> activeFilters, string searchString)
        {
            List<BaseCondition> conditions = BuildConditions(activeFilters, searchString);

            // Uses the same conditions as SearchAndFilter, but no limit is applied.
            return DatabaseWrapper.CountRows(conditions);
        }

        private PreviewTombstone CreateTombstonePreview(IReadOnlyDictionary<string, object> dataBaseRow, IEnumerable<IField> fields)
        {
            // The row must hold ID as a long, ShapePreview as a byte array and
            // LastModificationDate as a DateTime. A missing key or a wrong type throws.
            var id = (long)dataBaseRow["ID"];
            var tombstoneID = new TombstoneID(id.ToString(), DatabaseName);

            var tombstoneShape = (byte[])dataBaseRow["ShapePreview"];
            var lastModificationDate = (DateTime)dataBaseRow["LastModificationDate"];
            // Keyed by field name. Database takes the repository name instead of a column value,
            // and every other field must exist as a row column.
            var fieldValues = fields.ToDictionary(f => f.Name, f => f.Name == "Database" ? (object)DatabaseName : dataBaseRow[f.Name]);

            return new PreviewTombstone(tombstoneID, fieldValues, tombstoneShape, lastModificationDate);
        }

        private List<BaseCondition> BuildConditions(List<IFilter> activeFilters, string searchString)
        {
            // Both the ordered filter fields and the filter column models are read from the schema
            // again on every call.
            var conditionBuilder = new ConditionBuilder(DatabaseName, GetOrderedFilterFields(), GetFilterColumnModels());
            return conditionBuilder.Build(activeFilters, searchString);
        }

        private List<PreviewTombstone> GetTombstonePreviews(List<BaseCondition> conditions, int? limit, IFilter sortFilter, bool ascending)
        {
            List<IField> filterFields = GetOrderedFilterFields();
            string orderBy = GetOrderBy(sortFilter, filterFields);
            return DatabaseWrapper.GetFilteredContentRows(conditions, "Shape", limit, orderBy, ascending).Select(dataBaseRow => CreateTombstonePreview(dataBaseRow, filterFields)).ToList();
        }

        private static string GetOrderBy(IFilter sortFilter, IEnumerable<IField> orderedFields)
        {
            if (sortFilter == null)
            {
                // An empty string is returned when there is no sort filter, when the sort field is
                // the Database pseudo-field (no real column), and when the field is not a filter
                // field.
                return "";
            }

            if (sortFilter.Field.Name == "Database")
            {
                return "";
            }

            if (orderedFields.Any(f => DefaultFieldComparer.Equals(f, sortFilter.Field)))
            {
                return sortFilter.Field.Name;
            }

            return "";
        }

        public void Dispose()
        {
            DatabaseWrapper.Dispose();
        }

        public (bool, string) HasConflictingField(IFieldID inputField)
        {
            // GetFields returns a new list, so the reserved entries added below do not touch the
            // schema.
            var reservedField = this.GetFields();

            // Reserved English and French labels for the built-in columns. They match only through
            // DefaultFieldComparer, which receives the type as well.
            reservedField.Add(new FieldID("Creation date", FieldType.Date));
            reservedField.Add(new FieldID("Date de création", FieldType.Date));
            reservedField.Add(new FieldID("Last modification date", FieldType.Date));
            reservedField.Add(new FieldID("Date de dernière modification", FieldType.Date));
            reservedField.Add(new FieldID("Database", FieldType.ConstrainedText));
            reservedField.Add(new FieldID("Base de données", FieldType.ConstrainedText));

            // The second item is always DatabaseName, whether or not a conflict was found.
            return (reservedField.Any(f => DefaultFieldComparer.Equals(f, inputField)), this.DatabaseName);
        }
    }
}
