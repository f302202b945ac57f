/*
 * Turns a list of active filters and a free-text search into SQLite conditions for one database.
 * Each filter is checked in a fixed order, and the first rule that applies wins. The "Database"
 * filter becomes a constant condition saying whether this database is among the selected values. A
 * filter on a field this database lacks becomes a constant condition built from GetNullValues. Any
 * other filter gets a condition typed by its field type. A non-blank search adds one TextCondition
 * per searchable text column, and Build unions both lists.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.FilteringModel.Comparers;
using LorviLin.SQLiteWrapper;
using LorviLin.SQLiteWrapper.SQLConditions;
using FieldType = LorviLin.ContentRepository.FilteringModel.FieldType;

namespace LorviLin.ContentRepository.Tombstone
{
	internal class ConditionBuilder
	{
		private readonly string _databaseName;
		private readonly List<IField> _databaseFields;
		private readonly List<IColumnModel> _columnModels;

		public ConditionBuilder(string databaseName, List<IField> databaseFields, List<IColumnModel> columnModels)
		{
			_databaseName = databaseName;
			_databaseFields = databaseFields;
			_columnModels = columnModels;
		}

		#region Build conditions for SQLite

		/// <summary>
		/// The order matters: the "Database" check runs before the missing-field check, so the
		/// "Database" filter never falls through to it or to the type switch.
		/// </summary>
		public static BaseCondition BuildConditionForFilter(IFilter filter, string databaseName, IList<IField> databaseFilterFields)
		{
			BaseCondition condition;

			if ((condition = BuildConditionForDatabaseFilter(filter, databaseName)) != null)
				return condition;

			if ((condition = BuildConditionForMissingFilter(filter, databaseFilterFields)) != null)
				return condition;

			return BuildConditionForOtherFilters(filter);
		}

		private static BaseCondition BuildConditionForOtherFilters(IFilter filter)
		{
			switch (filter.Field.Type)
			{
				case FieldType.Boolean:
					return new BooleanCondition(filter.Field.Name, filter.GetNullValues,
						filter.FilteredValues.AsBooleanValueList());
				case FieldType.Text:
					// Text and image-path fields cannot take a filter condition, so reaching
					// either one throws.
					throw new Exception("ConvertToSQLFilter: You cannot filter with text fields");
				case FieldType.ImagePath:
					throw new Exception("ConvertToSQLFilter: You cannot filter with path fields");
				case FieldType.ConstrainedText:
					return new ConstrainedTextCondition(filter.Field.Name, filter.GetNullValues,
						filter.FilteredValues.AsTextValueList());
				case FieldType.Double:
					// Double and date filters reduce their selected values to a single min/max
					// interval.
					var (min, max) = filter.FilteredValues.AsDoubleInterval();
					return new NumberCondition(filter.Field.Name, filter.GetNullValues, min, max);
				case FieldType.Date:
					var (minDate, maxDate) = filter.FilteredValues.AsDateInterval();
					return new DateCondition(filter.Field.Name, filter.GetNullValues, minDate, maxDate);
				case FieldType.Unsupported:
					throw new ArgumentOutOfRangeException();
				default:
					throw new InvalidEnumArgumentException("ConvertToSQLFilter: Unknown Field Type");
			}
		}

		private static BaseCondition BuildConditionForMissingFilter(IFilter filter,
			IEnumerable<IField> databaseFilterFields)
		{
			// If no field of this database matches the filter's field, the result is a constant
			// condition built from GetNullValues rather than a condition on a column.
			return databaseFilterFields.Any(field => DefaultFieldComparer.Equals(field, filter.Field))
				? null
				: new ConstantIsTrueCondition(filter.GetNullValues);
		}

		private static BaseCondition BuildConditionForDatabaseFilter(IFilter filter, string databaseName)
		{
			// For example, with selected values ["A","B"] and databaseName "B", the constant
			// condition gets true; with databaseName "C" it gets false.
			return filter.Field.Name != "Database"
				? null
				: new ConstantIsTrueCondition(filter.FilteredValues.AsTextValueList().Contains(databaseName));
		}

		public List<BaseCondition> Build(List<IFilter> activeFilters, string searchString)
		{
			return BuildConditionsForFilters(activeFilters).Union(BuildConditionsForTextSearch(searchString)).ToList();
		}

		private List<BaseCondition> BuildConditionsForFilters(List<IFilter> activeFilters)
		{
			// A null filter list yields no conditions rather than an exception.
			if (activeFilters == null)
				return new List<BaseCondition>();
			return activeFilters.Select(filter => BuildConditionForFilter(filter, _databaseName, _databaseFields))
				.ToList();
		}

		private List<TextCondition> BuildConditionsForTextSearch(string searchString)
		{
			// A null, empty or whitespace search adds no text conditions.
			if (string.IsNullOrWhiteSpace(searchString))
				return new List<TextCondition>();

			return _columnModels.Where(column =>
										column.Type == ColumnType.Text &&
										column.IsFilterField &&
										column.Field != "Database")
								.Select(column => new TextCondition(column.Field, searchString))
								.ToList();
		}

		#endregion
	}
}
