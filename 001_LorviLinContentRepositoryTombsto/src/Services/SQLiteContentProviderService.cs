/*
 * Serves one local SQLite tombstone database of shape items. Each operation opens a fresh
 * TombstoneLocalRepository on the database file, uses it and disposes it, so no repository is kept
 * between calls. Reads and bulk updates run on the thread pool through Task.Run, while single
 * tombstone and field edits run on the caller's thread. The database's display name is the name of
 * the folder holding the file, and that name also seeds the fixed "Database" filter. Export is
 * refused for databases with dynamic fields before the work is handed to DatabaseManager.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.Common;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.Common.Language;
using LorviLin.ContentRepository.DatabaseSynchronization;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.FilteringModel.Comparers;
using LorviLin.ContentRepository.Tombstone.PossibleValues;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    public class SQLiteContentProviderService : IContentProviderReadWriteService, IContentProviderAdministrationService, IContentProviderExportService
    {
        private readonly string _databaseFullName;
        private readonly string _databaseName;
        private readonly IFilter _serviceNameFilter;
        
        public ItemType ContentItemType => ItemType.Shape;

        public SQLiteContentProviderService(string databaseFullName)
        {
            _databaseFullName = databaseFullName;
            // The name comes from the containing folder, not the file. For example,
            // "/libs/Shapes/content.db" gives "Shapes".
            _databaseName = new FileInfo(_databaseFullName).Directory.Name;

            // Same synthetic Database field as the connector-based provider, but keyed and valued
            // by the folder name.
            Field nameField = new Field("Database", "Database", FieldType.ConstrainedText, isRequired: true, isEditable: true, isFilterable: false, database: _databaseName);
            nameField.FieldNames[_databaseName] = nameField.Name;
            _serviceNameFilter = new Filter(nameField, new ConstrainedTextPossibleValues(new List<string>() { _databaseName }));
        }

        public string GetDataSourceLocation()
        {
            // Returns the folder-derived name, not the full file path.
            return _databaseName;
        }

        public IFilter GetServiceNameFilter()
        {
            return _serviceNameFilter;
        }

        public Task<List<IFilter>> GetOrderedFiltersAsync(List<IFilter> activeFilters)
        {
            // Runs on the thread pool so the SQLite work does not block the caller. The repository
            // is disposed on that worker thread.
            return Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    return repository.GetOrderedFilters(activeFilters);
                }
            });
        }

        public Task<List<IField>> GetOrderedFieldsAsync()
        {
            return Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    return repository.GetFields().Cast<IField>().ToList();
                }
            });
        }

        public Task<List<IField>> GetOrderedFilterFieldsAsync()
        {
            return Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    return repository.GetOrderedFilterFields();
                }
            });
        }

        public (bool, string) HasConflictingField(IFieldID inputField, string databaseName)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                return repository.HasConflictingField(inputField);
            }
        }

        /// <summary>
        /// ConfigureAwait(false) lets the continuation resume on any thread instead of the caller's
        /// context.
        /// </summary>
        public async Task InsertOrUpdateTombstonesAsync(List<InsertOrUpdateTombstone> tombstones)
        {
            await Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    repository.InsertOrUpdate(tombstones);
                }
            }).ConfigureAwait(false);
        }

        public void AddNewTombstone(InsertOrUpdateTombstone tombstone)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                repository.Add(tombstone);
            }
        }

        public void UpdateTombstone(InsertOrUpdateTombstone tombstone)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                repository.Update(tombstone);
            }
        }

        public void DeleteTombstone(ITombstoneID id)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                // Tombstone ids for this provider are numeric. Convert.ToInt64 throws if the id
                // cannot be converted.
                repository.DeleteTombstone(Convert.ToInt64(id.Id));
            }
        }

        public async Task<List<TombStoneIdWithAssociatedShape>> GetOrderedTombstoneShapesAsync(List<ITombstoneID> tombstoneIds)
        {
            return await Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    // Converts every id before the lookup, so one bad id fails the whole call.
                    List<long> convertedIds = tombstoneIds.Select((id) => Convert.ToInt64(id.Id)).ToList();
                    var tombstoneShapesFromOrderedIDs = repository.GetTombstoneShapesFromOrderedIDs(convertedIds);
                    // Pairs ids and shapes by position, so the repository must return one shape
                    // per id in the same order. Otherwise the indexing misaligns or goes out of
                    // range.
                    return tombstoneIds.Select((id, index) => new TombStoneIdWithAssociatedShape(id, tombstoneShapesFromOrderedIDs[index])).ToList();
                                                          
                }
            }).ConfigureAwait(false);
        }
        
        public void AddNewField(string name, FieldType type, bool isRequired, string databaseName)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                repository.AddNewField(name, type, isRequired);
            }
        }

        public void EditField(IFieldID field, string newFriendlyName, bool isRequired, string databaseName)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                repository.EditField(field, newFriendlyName, isRequired);
            }
        }
        
        /// <summary>
        /// Starts the move without awaiting it, so this method returns before the move finishes and
        /// the caller sees no result.
        /// </summary>
        public void FireMoveField(IFieldID field, IFieldID previousField, string databaseName)
        {
            MoveFieldAsync(field, previousField).FireAndForget();
        }

        private async Task MoveFieldAsync(IFieldID field, IFieldID previousField) 
        {
            // This repository stays open while GetOrderedFiltersAsync opens a second one on a
            // worker thread to read the current filter order.
            using (var repo = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                List<IField> filterFields = (await GetOrderedFiltersAsync(null)).Select(f => f.Field).ToList();
                // Single throws unless the moved field matches exactly one filter field.
                // SingleOrDefault gives a null target when previousField matches none, and that
                // null is passed to MoveField.
                IField sourceField = filterFields.Single(f => DefaultFieldComparer.Equals(field, f));
                IField targetField = filterFields.SingleOrDefault(f => DefaultFieldComparer.Equals(previousField, f));

                repo.MoveField(filterFields, sourceField, targetField);
            }
        }

        public void DeleteField(IFieldID field, string databaseName)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                repository.DeleteField(field);
            }
        }

        public async Task<PreviewTombstone> GetPreviewFromIDAsync(ITombstoneID id)
        {
            return await Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    return repository.GetTombstonePreviewById(Convert.ToInt64(id.Id));
                }
            }).ConfigureAwait(false);
        }

        public async Task<List<PreviewTombstone>> SearchAndFilterGetPreviewsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, IFilter sortFilter = null, bool ascending = true)
        {
            return await Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    return repository.SearchAndFilter(activeFilters, searchString, limit, sortFilter, ascending);
                }
            }).ConfigureAwait(false);
        }

        public void ExportDatabase(string databaseName, IFolder tombstoneRemoteFolder, IEnumerable<StructuredPath> libaryRoots, ICancellable cancellable)
        {
            using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
            {
                // The dynamic-field check uses a repository that is disposed when this block ends,
                // before DatabaseManager starts the export.
                if (repository.HasDynamicField())
                {
                    // Tells the user first, then throws, so the export is never started.
                    UserDialog.ImpossibleActionMessage(string.Format(Messages.Instance.Tombstone.ImpossibleActionWithDynamicFields, _databaseName));
                    throw new Exception("Cannot export a database with a dynamic field.");
                }
            }
            // The export is given the databaseName argument, not the folder-derived _databaseName.
            DatabaseManager.ExportDatabase(databaseName, tombstoneRemoteFolder, libaryRoots, cancellable);
        }

        public void CleanCanceledDatabaseExport(string databaseName)
        {
            DatabaseManager.CleanAfterCanceledExport();
        }

        public Task<long> SearchAndFilterGetResultCountAsync(List<IFilter> activeFilters, string searchString)
        {
            return Task.Run(() =>
            {
                using (var repository = new TombstoneLocalRepository(_databaseFullName, _databaseName))
                {
                    return repository.CountTombstones(activeFilters, searchString);
                }
            });
        }

        public async Task<ItemSearchResults> GetContentResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = null, int? skip = null, IFilter sortFilter = null, bool ascending = true)
        {
            // Runs two separate queries: one page of previews, then a total count with the same
            // filters and search. The skip value is not forwarded, so the page always starts at
            // the first match.
            var tombstones = await SearchAndFilterGetPreviewsAsync(activeFilters, searchString, limit, sortFilter, ascending);
            var total = await SearchAndFilterGetResultCountAsync(activeFilters, searchString);
            // A null limit is reported as 0, and the invalid item count is always 0.
            return new ItemSearchResults(tombstones, total, limit ?? 0, 0);
        }

        public Task<IFilter> GetFilterWithUpdatedPossibleValuesAsync(IField field, List<IFilter> activeFilters)
        {
            // This provider builds all filters at once through GetOrderedFiltersAsync instead of
            // one at a time.
            throw new NotSupportedException("Updating possible values of a single filter is not supported with this type of provider.");
        }
    }
}
