/*
 * Gathers filter fields or filters from several content services and reduces them to one ordered,
 * deduplicated list. Entries are deduplicated with the default comparers and ordered with
 * "Database" first, then editable ones. Equivalent entries are then merged into the instance that
 * was kept, mutating it in place. FieldNames collects each database's name for the field,
 * IsRequired holds only if all equivalents are required, and possible values are merged. A service
 * not selected by the active filters contributes only its service-name filter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.Common.Extensions;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.FilteringModel.Comparers;
using LorviLin.ContentRepository.Tombstone.Services;

namespace LorviLin.ContentRepository.Tombstone
{
	internal static class FilterRetriever
	{
		#region Public methods

		public static async Task<List<IField>> GetOrderedFilterFieldsAsync(IEnumerable<IContentProviderExportService> services)
		{
			var allFields = await services
								  .Select(s => s.GetOrderedFilterFieldsAsync())
								  .ToList()
								  .MergeTasksResultsAsync();

			// Distinct keeps the first occurrence of each equivalent group, so the instance
			// MergeFields later mutates is the one from the earliest service.
			var distinctSortedFields = GetOrderedDistinctFields(allFields);
			MergeFields(distinctSortedFields, allFields);

			return distinctSortedFields;
		}


		public static async Task<List<IFilter>> GetOrderedFiltersAsync(IEnumerable<IContentProviderReadService> services, List<IFilter> activeFilters)
		{
			var allFilters = await services
								   .Select(s => GetOrderedFiltersFromServiceAsync(activeFilters, s))
								   .MergeTasksResultsAsync();

			var distinctOrderedFilters = GetOrderedDistinctFilters(allFilters);
			// The fields are taken from the kept filters, so merging updates the Field objects
			// those returned filters hold.
			var distinctOrderedFields = distinctOrderedFilters.Select(filter => filter.Field).ToList();

			var allFields = allFilters.Select(filter => filter.Field).ToList();
			MergeFields(distinctOrderedFields, allFields);

			MergePossibleValues(distinctOrderedFilters, allFilters);

			return distinctOrderedFilters;
		}

		public static List<IFilter> GetFiltersForService(IEnumerable<IFilter> activeFilters, IContentProvider service)
		{
			if (activeFilters == null)
				return null;
			// Null active filters pass through as null. Otherwise the "Database" filter is
			// dropped, as is any filter whose field has no name registered for this service's data
			// source location.
			return activeFilters.Where(f => f.Field.Name != "Database" && f.Field.FieldNames.ContainsKey(service.GetDataSourceLocation())).ToList();
		}

		#endregion

		#region Merging

		/// <summary>
		/// For all given fields, merge data from other equivalent fields
		/// </summary>
		private static void MergeFields(IEnumerable<IField> distinctFields, List<IField> allFields)
		{
			foreach (var field in distinctFields)
			{
				var sameFields = allFields.Where(f => DefaultFieldComparer.Equals(f, field)).ToList();

				// Every field other than "Database" passes, but a "Database" field passes only
				// with exactly one database. Each field that passes must list exactly one
				// database, or Single throws. Equivalent fields from databases A and B add keys A
				// and B, each mapped to that field's own Name; a key already present keeps its
				// name.
				sameFields.Where(f => f.Name != "Database" || f.Databases.Count == 1).ForEach(f =>
				{
					var key = f.Databases.Single();
					if (!field.FieldNames.ContainsKey(key))
						field.FieldNames.Add(key, f.Name);
				});

				// A single optional equivalent makes the merged field optional.
				field.IsRequired = sameFields.All(f => f.IsRequired);
			}
		}

		/// <summary>
		/// For all given filters, merge data from other equivalent filters
		/// </summary>
		private static void MergePossibleValues(IEnumerable<IFilter> filters, List<IFilter> allFilters)
		{
			foreach (var filter in filters)
			{
				var sameFilters = allFilters.Where(f => DefaultFilterComparer.Equals(f, filter))
											.Select(f => f.PossibleValues);

				// The equivalents include the filter's own values; a filter with null
				// PossibleValues is left unmerged.
				filter.PossibleValues?.Merge(sameFilters);
			}
		}

		#endregion

		#region Private methods

		private static async Task<List<IFilter>> GetOrderedFiltersFromServiceAsync(List<IFilter> activeFilters, IContentProviderReadService service)
		{
			// An unselected service still returns its name filter, so the merged "Database" filter
			// keeps listing it.
			if (!CompositeContentProviderService.IsServiceSelected(activeFilters, service))
			{
				return new List<IFilter>(GetDatabaseFilter(service));
			}
			var activeFiltersForDatabase = GetFiltersForService(activeFilters, service);
			return await service.GetOrderedFiltersAsync(activeFiltersForDatabase);
		}

		private static IEnumerable<IFilter> GetDatabaseFilter(IContentProvider service)
		{
			return new[] { service.GetServiceNameFilter() };
		}

		private static List<IFilter> GetOrderedDistinctFilters(IEnumerable<IFilter> allFilters)
		{
			// OrderByDescending on a bool puts true first, and the stable sort keeps service order
			// among ties.
			return allFilters.Distinct(DefaultFilterComparer.Instance)
							 .OrderByDescending(f => f.Field.Name == "Database")
							 .ThenByDescending(f => f.Field.IsEditable)
							 .ToList();
		}

		private static List<IField> GetOrderedDistinctFields(IEnumerable<IField> allFields)
		{
			return allFields.Cast<IField>()
							.Distinct(DefaultFieldComparer.Instance)
							.OrderByDescending(f => f.Name == "Database")
							.ThenByDescending(f => f.IsEditable)
							.ToList();
		}

		#endregion
	}
}
