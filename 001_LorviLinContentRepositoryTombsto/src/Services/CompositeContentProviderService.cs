/*
 * Combines several content providers behind one service by routing each call to providers of the
 * needed interface type. A call either goes to the single provider whose GetDataSourceLocation
 * equals a database name, or to every provider of that type. Batched reads group tombstone IDs by
 * database, send each group to its own provider, then restore the caller's order. Search and count
 * go through a PreviewTombstoneSearcher, which is given a lambda that fetches read services from
 * this composite. Provider lists can be narrowed by an active "Database" filter whose raw value
 * lists the wanted locations.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.Common;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// The composite has no location or name filter of its own: both methods return null, and it
    /// reports its item type as Shape.
    /// </summary>
    internal class CompositeContentProviderService : ICompositeContentProviderService
    {
        /// <summary>
        /// Lookups run OfType over this list on every call, so a provider implementing several
        /// interfaces takes part in each matching kind of call.
        /// </summary>
        private readonly List<IContentProvider> _services;
        /// <summary>
        /// The lambda forwards its argument to GetServices, so the searcher obtains read services
        /// from this composite's provider list whenever it invokes it.
        /// </summary>
        private readonly PreviewTombstoneSearcher _previewTombstoneSearcher;

        public ItemType ContentItemType { get; } = ItemType.Shape;

        public CompositeContentProviderService(List<IContentProvider> services)
        {
            _services = services;
            _previewTombstoneSearcher = new PreviewTombstoneSearcher(f => GetServices<IContentProviderReadService>(f));
        }

        public string GetDataSourceLocation()
        {
            return null;
        }

        public IFilter GetServiceNameFilter()
        {
            return null;
        }

        /// <summary>
        /// With no database name and no filters, every read-write provider is kept, and each one
        /// contributes its location.
        /// </summary>
        public List<string> GetEditableServiceNames()
        {
            return GetServices<IContentProviderReadWriteService>().Select(service => service.GetDataSourceLocation()).ToList();
        }

        /// <summary>
        /// The named sub-service goes through GetService, which throws when zero or several read
        /// providers report that location.
        /// </summary>
        public async Task<List<IFilter>> GetOrderedFiltersOnSubServiceAsync(List<IFilter> activeFilters, string subServiceName)
        {
            return await FilterRetriever.GetOrderedFiltersAsync(GetServices<IContentProviderReadService>(subServiceName), activeFilters);
        }

        public async Task<List<IFilter>> GetOrderedFiltersAsync(List<IFilter> activeFilters)
        {
            return await FilterRetriever.GetOrderedFiltersAsync(GetServices<IContentProviderReadService>(), activeFilters);
        }

        public Task<List<IField>> GetOrderedFieldsAsync()
        {
            throw new NotImplementedException("Not used by legacy tombstones module");
        }
        
        /// <summary>
        /// Filter fields come from export providers, not from read providers.
        /// </summary>
        public async Task<List<IField>> GetOrderedFilterFieldsAsync()
        {
            return await FilterRetriever.GetOrderedFilterFieldsAsync(GetServices<IContentProviderExportService>());
        }

        /// <summary>
        /// Example: IDs [a(db1), b(db2), c(db1)] form groups db1:[a,c] and db2:[b], so each
        /// provider is called once and the results are merged. The final Select then matches
        /// results back to the inputs, giving a, b, c in input order.
        /// </summary>
        public async Task<List<TombStoneIdWithAssociatedShape>> GetOrderedTombstoneShapesAsync(List<ITombstoneID> tombstoneIds)
        {
            List<TombStoneIdWithAssociatedShape> results = await tombstoneIds.GroupBy(tid => tid.Database)
                .Select(shapesByService =>
                {
                    var specificService = GetService<IContentProviderReadService>(shapesByService.Key);
                    var tombstonesIdsByService = shapesByService.ToList();
                    return specificService.GetOrderedTombstoneShapesAsync(tombstonesIdsByService);
                })
                .ToList().MergeTasksResultsAsync(); // tombstones Ids could come mixed => need to group them by service to make actions efficiently - e.g. avoiding file downloads => merge results => preserve order

            // == on the interface type ITombstoneID compares references, so each result must carry
            // the same ID instance that was passed in. Single throws if an ID has no result or has
            // several.
            return tombstoneIds.Select(id => results.Single(result => result.TombstoneId == id)).ToList();
        }

        public async Task<PreviewTombstone> GetPreviewFromIDAsync(ITombstoneID id)
        {
            return await GetService<IContentProviderReadService>(id.Database).GetPreviewFromIDAsync(id).ConfigureAwait(false);
        }

        public async Task<List<PreviewTombstone>> SearchAndFilterGetPreviewsAsync(List<IFilter> activeFilters, string searchString,
            int? limit = null, IFilter sortFilter = null, bool ascending = true)
        {
            return await _previewTombstoneSearcher.GetResultsAsync(activeFilters, searchString, limit, sortFilter, ascending);
        }

        public async Task<long> SearchAndFilterGetResultCountAsync(List<IFilter> activeFilters, string searchString)
        {
            return await _previewTombstoneSearcher.CountResultsAsync(activeFilters, searchString);
        }

        /// <summary>
        /// Runs the preview search and then a separate count with the same filters and search
        /// string. The two numeric arguments passed on are limit, or 0 when it is null, and 0.
        /// </summary>
        public async Task<ItemSearchResults> GetContentResultsAsync(List<IFilter> activeFilters, string searchString,
            int? limit = null, int? skip = null, IFilter sortFilter = null, bool ascending = true)
        {
            var pageResults =
                await SearchAndFilterGetPreviewsAsync(activeFilters, searchString, limit, sortFilter, ascending);
            var upLoadedContentResultCount = await SearchAndFilterGetResultCountAsync(activeFilters, searchString);
            return new ItemSearchResults(pageResults, upLoadedContentResultCount, limit ?? 0, 0);
        }

        public Task<IFilter> GetFilterWithUpdatedPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Only results whose first item is true are taken. If no provider reports one,
        /// FirstOrDefault returns the default tuple (false, null). A null databaseName checks every
        /// read-write provider.
        /// </summary>
        public (bool, string) HasConflictingField(IFieldID inputField, string databaseName)
        {
            return GetServices<IContentProviderReadWriteService>(databaseName).Select(s => s.HasConflictingField(inputField, null)).FirstOrDefault(r => r.Item1);
        }
        
        /// <summary>
        /// All providers run concurrently, and each receives only the tombstones whose DatabaseName
        /// equals its location. A provider with no matches still gets an empty list. Tombstones
        /// naming no known provider are sent nowhere.
        /// </summary>
        public async Task InsertOrUpdateTombstonesAsync(List<InsertOrUpdateTombstone> tombstones)
        {
            await Task.WhenAll(GetServices<IContentProviderReadWriteService>().Select(service => service.InsertOrUpdateTombstonesAsync(tombstones
                    .Where(t => service.GetDataSourceLocation() == t.DatabaseName).ToList())))
                .ConfigureAwait(false);
        }

        /// <summary>
        /// Single-item writes need exactly one read-write provider with that location; otherwise
        /// Single throws.
        /// </summary>
        public void AddNewTombstone(InsertOrUpdateTombstone tombstone)
        {
            var service = GetService<IContentProviderReadWriteService>(tombstone.DatabaseName);
            service.AddNewTombstone(tombstone);
        }

        public void UpdateTombstone(InsertOrUpdateTombstone tombstone)
        {
            var service = GetService<IContentProviderReadWriteService>(tombstone.DatabaseName);
            service.UpdateTombstone(tombstone);
        }

        public void DeleteTombstone(ITombstoneID id)
        {
            var service = GetService<IContentProviderReadWriteService>(id.Database);
            service.DeleteTombstone(id);
        }

        /// <summary>
        /// Locations are compared with ordinal string equality. Single throws
        /// InvalidOperationException on zero or duplicate matches.
        /// </summary>
        private T GetService<T>(string databaseName) where T : IContentProvider
        {
            return _services.OfType<T>().Single(s => s.GetDataSourceLocation() == databaseName);
        }

        /// <summary>
        /// Passes null filters, so IsServiceSelected keeps every provider.
        /// </summary>
        private List<T> GetServices<T>(string databaseName = null) where T : IContentProvider
        {
            return GetServices<T>(null, databaseName);
        }

        /// <summary>
        /// A named provider is still checked against the Database filter. A name the filter
        /// excludes therefore yields an empty list, not an exception.
        /// </summary>
        private List<T> GetServices<T>(List<IFilter> activeFilters, string databaseName = null) where T : IContentProvider
        {
            List<T> selectedServices = databaseName != null ? new List<T> { GetService<T>(databaseName) } : _services.OfType<T>().ToList();
            return FilterServicesByName(activeFilters, selectedServices).ToList();
        }

        /// <summary>
        /// Administration calls reach one provider when a name is given, or every administration
        /// provider when databaseName is null. The per-provider database argument is always null.
        /// </summary>
        public void AddNewField(string name, FieldType type, bool isRequired, string databaseName)
        {
            GetServices<IContentProviderAdministrationService>(databaseName).ForEach(s => s.AddNewField(name, type, isRequired, null));
        }

        public void EditField(IFieldID field, string newFriendlyName, bool isRequired, string databaseName)
        {
            GetServices<IContentProviderAdministrationService>(databaseName).ForEach(s => s.EditField(field, newFriendlyName, isRequired, null));
        }

        public void FireMoveField(IFieldID field, IFieldID previousField, string databaseName)
        {
            GetServices<IContentProviderAdministrationService>(databaseName).ForEach(s => s.FireMoveField(field, previousField, null));
        }

        public void DeleteField(IFieldID field, string databaseName)
        {
            GetServices<IContentProviderAdministrationService>(databaseName).ForEach(s => s.DeleteField(field, null));
        }

        /// <summary>
        /// Export requires exactly one matching export provider. Cleanup uses the list form, so a
        /// null name cleans on every export provider.
        /// </summary>
        public void ExportDatabase(string databaseName, IFolder tombstoneRemoteFolder, IEnumerable<StructuredPath> libaryRoots, ICancellable cancellable)
        {
            GetService<IContentProviderExportService>(databaseName).ExportDatabase(databaseName, tombstoneRemoteFolder, libaryRoots, cancellable);
        }

        public void CleanCanceledDatabaseExport(string databaseName)
        {
            GetServices<IContentProviderExportService>(databaseName).ForEach(service => service.CleanCanceledDatabaseExport(databaseName));
        }

        private static IEnumerable<T> FilterServicesByName<T>(List<IFilter> activeFilters, List<T> services) where T : IContentProvider
        {
            return services.Where(service => IsServiceSelected(activeFilters, service));
        }

        /// <summary>
        /// No filter list, no "Database" filter, or a raw value that is not an IList selects every
        /// provider. SingleOrDefault throws if two filters are named "Database". Otherwise the
        /// items are cast to string, and the provider is kept when its location is listed. Example:
        /// ["db1"] keeps "db1" and drops "db2".
        /// </summary>
        public static bool IsServiceSelected<T>(IEnumerable<IFilter> activeFilters, T service) where T : IContentProvider
        {
            var databaseFilter = activeFilters?.SingleOrDefault(f => f.Field.Name == "Database");
            return !(databaseFilter?.FilteredValues.RawValue is IList wishList) 
                   || wishList.Cast<string>().ToList().Contains(service.GetDataSourceLocation()); //FilteredValues.RawValue is the converted list of the choices made in the ListFilterControl
        }
    }
}
