/*
 * Runs a preview search across the services the services provider picks for the active filters,
 * giving each service only the filters it can handle. Results from all services are merged, then
 * sorted again with the same sort filter and direction. The merged list is finally cut to the
 * limit, because each service applies the limit on its own. Counting runs the per-service counts
 * concurrently and sums them.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.Common.Extensions;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;
using System.Linq;
using LorviLin.ContentRepository.Tombstone.Services;

namespace LorviLin.ContentRepository.Tombstone
{
	internal class PreviewTombstoneSearcher
	{
		private readonly Func<List<IFilter>, IList<IContentProviderReadService>> _servicesProvider;

		public PreviewTombstoneSearcher(Func<List<IFilter>, IList<IContentProviderReadService>> servicesProviderProvider)
		{
			_servicesProvider = servicesProviderProvider;
		}

		public async Task<List<PreviewTombstone>> GetResultsAsync(List<IFilter> activeFilters, string searchString, int? limit,
																  IFilter sortFilter, bool ascending)
		{
			// For example, with a limit of 10 and three services, up to 30 previews are merged and
			// re-sorted, and only the first 10 are kept.
			return Limit(TombstoneSorter.Sort(await GetPreviewTombstonesAsync(activeFilters, searchString,
																			  limit, sortFilter, ascending),
													sortFilter, ascending), limit);
		}

		private static List<PreviewTombstone> Limit(List<PreviewTombstone> tombstones, int? limit)
		{
			// A null limit keeps every merged result.
			return limit == null
				? tombstones
				: tombstones.Take(limit.Value).ToList();
		}

		private async Task<List<PreviewTombstone>> GetPreviewTombstonesAsync(List<IFilter> activeFilters, string searchString,
																			 int? limit, IFilter sortFilter, bool ascending)
		{
			return await _servicesProvider(activeFilters).Select(s =>
			{
				var activeFiltersForService = FilterRetriever.GetFiltersForService(activeFilters, s);
				return s.SearchAndFilterGetPreviewsAsync(activeFiltersForService, searchString, limit, sortFilter, ascending);
			}).MergeTasksResultsAsync();
		}

		public async Task<long> CountResultsAsync(List<IFilter> activeFilters, string searchString)
		{
			// Task.WhenAll waits for every service count, and a failure in any one of them faults
			// the whole total.
			return (await Task.WhenAll(_servicesProvider(activeFilters).Select(s =>
			{
				var activeFiltersForService = FilterRetriever.GetFiltersForService(activeFilters, s);
				return s.SearchAndFilterGetResultCountAsync(activeFiltersForService, searchString);
			}).ToList())).Sum();
		}
	}
}
