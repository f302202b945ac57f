/*
 * Serves a folder of tabular content as a searchable data source, where the folder is either local
 * or reached through an IOnlineFileStorageWrapper. The constructor builds lazy schema and data
 * readers that pick the Schema and Data files from the folder, preferring xlsx over csv, and
 * resolve images under its Images subfolder. A failed reader build is replaced by a fresh Lazy so
 * that the next access retries. Searches read the schema, filter and sort the data rows, page them
 * and then clear the data cache. When a wrapper is present, SharePoint contexts are authenticated
 * once under a lock and re-authenticated once after an exception that signals an expired session.
 */
using Microsoft.SharePoint.Client;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading.Tasks;

using LorviLin.Common.Enums;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.Common.Network;
using LorviLin.Common.OnlineFileStorage;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.Common.SharePoint.Authentication;
using LorviLin.Common.SharePoint.DocumentLibrary;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Helpers;
using LorviLin.ContentRepository.Tombstone.Helpers.FileReader;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;
using Field = LorviLin.ContentRepository.FilteringModel.Field;
using LocalFolder = LorviLin.Common.FileOrFolder.LocalFolder;

namespace LorviLin.ContentRepository.Tombstone.Connectors.File
{
    internal class FileConnector : ConnectorWithRenameFormatBase
    {
        /// <summary>
        /// Page size used when GetSearchResultsAsync gets no limit.
        /// </summary>
        private const int ResultsDefaultLimit = 200;

        /// <summary>
        /// Guards _alreadyAuthenticated so concurrent calls authenticate the SharePoint contexts
        /// only once.
        /// </summary>
        private readonly object _lock = new object();
        private readonly DataSourceFeatures _features;
        private readonly StructuredPath _folderPath;
        private readonly bool _isUserAdmin;
        private readonly IOnlineFileStorageWrapper _onlineFileStorageWrapper;

        /// <summary>
        /// These fields are not readonly because a failed build swaps in a new Lazy, letting the
        /// next access retry instead of rethrowing the exception a Lazy caches.
        /// </summary>
        private Lazy<ISchemaFileReader> _schemaFileReader;
        private Lazy<IDataFileReader> _dataFileReader;

        /// <summary>
        /// Set only after AuthenticateContexts returns, and cleared by RetryAuthenticate to force a
        /// new token.
        /// </summary>
        private bool _alreadyAuthenticated;

        public override string SourceUri => _folderPath.PathAsString;
        public override string ConfigurationFolderLocation => SourceUri;
        public override DataSourceFeatures Features => _features;

        private ISchemaFileReader SchemaFileReader => _schemaFileReader.Value;

        private IDataFileReader DataFileReader => _dataFileReader.Value;

        /// <summary>
        /// isUserAdmin is used only by GetAccessibilityAsync; a null wrapper makes every path below
        /// treat the folder as local.
        /// </summary>
        public FileConnector(string folderPath, IContentTemplateHelper contentTemplateHelper, bool isUserAdmin, IOnlineFileStorageWrapper onlineFileStorageWrapper = null) : base(contentTemplateHelper)
        {
            _folderPath = folderPath.ToStructuredPath();
            _isUserAdmin = isUserAdmin;
            _onlineFileStorageWrapper = onlineFileStorageWrapper;

            _alreadyAuthenticated = false;

            // Only wraps the reader factories in Lazy values; the schema and data files are
            // located on first use, not here.
            SetSchemaAndDataReaders();

            _features = DataSourceFeatures.Browse
                         | DataSourceFeatures.InsertAll
                         | DataSourceFeatures.EditTemplate
                         | DataSourceFeatures.SortResults
                         | DataSourceFeatures.SaveSearch;

            // SharePoint folders also require images to be downloaded one at a time.
            if (_folderPath.IsSharepoint())
            {
                _features |= DataSourceFeatures.RequiresSequentialImagesDownload;
            }
        }

        public override INameValidator GetNameValidator()
        {
            return _folderPath.GetNameValidator();
        }

        public override async Task<List<Field>> GetSchemaAsync()
        {
            // Schema reading runs inside the authentication wrapper, so on SharePoint the first
            // schema call also signs in.
            return await WithAuthenticationAsync(async () =>
            {
                return await SchemaFileReader.GetFieldsAsync();
            });
        }

        public override async Task<SearchResults<byte[]>> GetSearchResultsAsync(
            List<IFilter> activeFilters,
            string searchString,
            int? limit = null,
            int? skip = null,
            IFilter sortFilter = null,
            bool ascending = true)
        {
            // Reading the schema first also authenticates before the data file is read.
            var fields = await GetSchemaAsync();
            var fileResults = await DataFileReader.GetFileResultsAsync();

            var searchResultsFilter = new SearchResultsFilter(activeFilters, fields, searchString, sortFilter, ascending);
            // Filtering and sorting cover every row before paging, so the total reported below is
            // the filtered count, not the page size.
            var filteredResults = searchResultsFilter.FilterAndSort(fileResults.Results).Cast<SearchResult<byte[]>>().ToList();

            var actualLimit = limit ?? ResultsDefaultLimit;
            // Example: 250 matching rows with no limit or skip return rows 1 to 200 and report a
            // total of 250, while skip 200 returns the last 50.
            var selectedResults = filteredResults
                                 .Skip(skip ?? 0)
                                 .Take(actualLimit)
                                 .ToList();

            // Clearing the cache after each search makes the next call read the data again.
            DataFileReader.InvalidateDataCache();

            return new SearchResults<byte[]>(
                selectedResults
                   .Select(result =>
                    {
                        // Each result is rebuilt with its metadata rearranged against the schema
                        // fields for the preview tombstone; id, date and preview are kept as they
                        // are.
                        return new SearchResult<byte[]>(result.Id,
                                                        result.LastModificationDate,
                                                        result.Preview,
                                                        FileValuesHelper.ArrangeMetadataForPreviewTombstone(result.Metadata, fields));
                    })
                   .ToList(),
                filteredResults.Count,
                actualLimit,
                fileResults.InvalidRowCount);
        }

        public override async Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field,
                                                                                 List<IFilter> activeFilters)
        {
            // The Database field has one possible value, this connector's source path, and no file
            // is read for it.
            if (field.Name == "Database")
            {
                return new[] { SourceUri };
            }

            // Only the active filters apply here, with no search string or sort, so the values
            // come from every row those filters keep.
            var searchResultsFilter = new SearchResultsFilter(activeFilters);
            var fileResults = await DataFileReader.GetFileResultsAsync();

            return FileValuesHelper.GetFieldValues(searchResultsFilter.FilterAndSort(fileResults.Results), field);
        }

        public override async Task<string> DownloadImageToLocalPathAsync(string imageIdentifier)
        {
            var imageStructuredPath = imageIdentifier.ToStructuredPath();
            // The SharePoint route needs both a wrapper and a SharePoint path; any other
            // identifier is downloaded as bytes to a local file.
            if (_onlineFileStorageWrapper != null && imageStructuredPath.IsSharepoint())
            {
                try
                {
                    // A WebException gets exactly one retry. A second failure, or any other
                    // exception such as the subpath check in
                    // DownloadImageFromSharePointToLocalPathAsync, is logged by the outer catch
                    // and yields null.
                    try
                    {
                        return await DownloadImageFromSharePointToLocalPathAsync(imageStructuredPath);
                    }
                    catch (WebException webException)
                    {
                        Common.Logging.Log.Warning($"{nameof(WebException)} caught while downloading image from Sharepoint, retrying: {imageStructuredPath}", webException);
                        // Downloading a picture sometimes fails, retry once
                        return await DownloadImageFromSharePointToLocalPathAsync(imageStructuredPath);
                    }
                }
                catch (Exception exception)
                {
                    Common.Logging.Log.Error($"Failed to download sharepoint picture {imageStructuredPath}", exception);
                    return null;
                }
            }
            else
            {
                return await imageIdentifier.DownloadBytesToLocalFileAsync();
            }
        }

        public override Task<AccessibilityType> GetAccessibilityAsync()
        {
            try
            {
                // Checks run in order: existence, read access, then write access only for admins.
                // A non-admin with read access is Accessible, while an admin needs write access
                // for AccessibleForAdmin and otherwise gets InsufficientWritingRight. Any
                // exception is logged and reported as PathNotFound.
                var folder = GetFolder();

                if (!folder.Exists)
                {
                    return Task.FromResult(AccessibilityType.PathNotFound);
                }

                if (!folder.HasReadAccess())
                {
                    return Task.FromResult(AccessibilityType.InsufficientReadingRight);
                }

                return Task.FromResult(!_isUserAdmin ? AccessibilityType.Accessible 
                                                     : folder.HasWriteAccess() ? AccessibilityType.AccessibleForAdmin 
                                                                               : AccessibilityType.InsufficientWritingRight);
            }
            catch
            {
                Common.Logging.Log.Error($"Failure while trying to get accessibility of {_folderPath}");
                return Task.FromResult(AccessibilityType.PathNotFound);
            }
        }

        private async Task<string> DownloadImageFromSharePointToLocalPathAsync(StructuredPath imageStructuredPath)
        {
            // Runs on the thread pool, since the wrapper lookup and download below are synchronous
            // calls.
            return await Task.Run(() =>
            {
                // Only images under the wrapper's root can be resolved, because the lookup takes a
                // path relative to that root.
                if (!imageStructuredPath.IsSubPathOf(_onlineFileStorageWrapper.Path))
                {
                    throw new ArgumentException($"The image path is not a subPath of {_onlineFileStorageWrapper.Path}");
                }

                var relativePathFromSharepoint = imageStructuredPath.RelativePathFrom(_onlineFileStorageWrapper.Path);
                var location = _onlineFileStorageWrapper.GetFileOrNothing((UrlLikePath)relativePathFromSharepoint);
                // A temporary local file path is created before the lookup; the image is written
                // there only when the wrapper finds the file, and otherwise null is returned.
                var localFilePath = Common.Config.FileSystem.CreateTempFileInfo("", false).FullName;

                if (location == null)
                {
                    Common.Logging.Log.Error($"Failed to download sharepoint picture {imageStructuredPath}");
                    return null;
                }

                location.DownloadTo(localFilePath);
                return localFilePath;
            });
        }

        public override async Task<List<IContentTemplate>> GetTemplatesAsync()
        {
            return await Task.Run(() =>
            {
                return WithAuthentication(() =>
                {
                    return ContentTemplateHelper.GetTemplates().ToList();
                });
            });
        }

        /// <summary>
        /// Runs fn after making sure the contexts are authenticated. If fn throws an exception that
        /// signals an expired session, it authenticates again and runs fn one more time, letting a
        /// second failure propagate. Other exceptions pass through unchanged.
        /// </summary>
        T WithAuthentication<T>(Func<T> fn)
        {
            AuthenticateContextsIfNeeded();

            try
            {
                return fn();
            }
            catch (Exception e) when (ExceptionMeansNewAuthenticationNeeded(e))
            {
                RetryAuthenticate();
                return fn();
            }
        }

        /// <summary>
        /// Async counterpart of WithAuthentication, with the same single re-authentication retry
        /// and fn awaited on each attempt.
        /// </summary>
        async Task<T> WithAuthenticationAsync<T>(Func<Task<T>> fn)
        {
            T result = default;
            AuthenticateContextsIfNeeded();
            try
            {
                result = await fn();
            }
            catch (Exception e) when (ExceptionMeansNewAuthenticationNeeded(e))
            {
                RetryAuthenticate();
                result = await fn();
            }
            
            return result;
        }

        /// <summary>
        /// A WebException counts as needing a new token unless its response shows throttling, which
        /// is not retried here. A ServerUnauthorizedAccessException always counts, and any other
        /// exception never does.
        /// </summary>
        static bool ExceptionMeansNewAuthenticationNeeded(Exception ex)
        {
            return ex is WebException err
                       ? !SharePointContextWrapper.IsTrafficBeingThrottled(err.Response as HttpWebResponse)
                       : ex is ServerUnauthorizedAccessException;
        }

        /// <summary>
        /// The flag must be cleared first, because AuthenticateContextsIfNeeded returns early while
        /// it is set.
        /// </summary>
        private void RetryAuthenticate()
        {
            Common.Logging.Log.Error($"[SharePoint] Getting a new token for {_onlineFileStorageWrapper.Path}.");
            _alreadyAuthenticated = false;
            AuthenticateContextsIfNeeded();
        }

        private void AuthenticateContextsIfNeeded()
        {
            // Make sure only one thread tries to authenticate the contexts at a time
            lock (_lock)
            {
                // Local folders have no wrapper and never authenticate.
                if (_alreadyAuthenticated || _onlineFileStorageWrapper == null)
                {
                    return;
                }

                Common.Logging.Log.Info("Start sharepoint authenticate");
                // If this throws, the flag stays false and the next call tries again.
                SharePointService.Instance.SharePointContextFactory.AuthenticateContexts(_folderPath,
                                                                                         ReasonType.ForLoginOnUpSlidStartup,
                                                                                         PathHelper.ResolvePathType(_folderPath.PathAsString));
                _alreadyAuthenticated = true;
                Common.Logging.Log.Info("Finished sharepoint authenticate");
            }
        }

        private void SetSchemaAndDataReaders()
        {
            // The folder object is created once and shared by both lazy factories and by their
            // retry replacements.
            var folder = GetFolder();

            _schemaFileReader = new Lazy<ISchemaFileReader>(() =>
            {
                return GetSchemaFileReader(folder);
            });

            var imagesFolderPath = _folderPath.Combine("Images");
            _dataFileReader = new Lazy<IDataFileReader>(() =>
            {
                // Evaluating SchemaFileReader as the argument builds the schema reader before the
                // data reader.
                return GetDataFileReader(imagesFolderPath, folder, SchemaFileReader);
            });
        }

        private IFolder GetFolder()
        {
            if (_onlineFileStorageWrapper != null)
            {
                // An empty relative path addresses the wrapper's root folder; the Action passed
                // does nothing.
                var onlinePath = new UrlLikePath(string.Empty);

                return new OnlineFolder(_onlineFileStorageWrapper, onlinePath, () => { });
            }
            else
            {
                return new LocalFolder(_folderPath.PathAsString);
            }
        }

        private ISchemaFileReader GetSchemaFileReader(IFolder folder)
        {
            try
            {
                var files = folder.EnumerateFiles("*").ToList();
                // Schema.xlsx takes precedence and Schema.csv is used only when no xlsx exists;
                // Single throws when neither is present. Names are matched case-sensitively.
                var xlsxFile = files
                              .SingleOrDefault(f => f.Name == "Schema.xlsx");

                if (xlsxFile != null)
                {
                    return new SchemaXlFileReader(xlsxFile);
                }

                return new SchemaCsvFileReader(files.Single(f => f.Name == "Schema.csv"));
            }
            catch (Exception e)
            {
                // Replaces the faulted Lazy so the next access retries the lookup instead of
                // rethrowing the cached failure; the exception still reaches the current caller.
                _schemaFileReader = new Lazy<ISchemaFileReader>(() => GetSchemaFileReader(folder));
                throw e.Capture();
            }
        }

        private IDataFileReader GetDataFileReader(StructuredPath imagesFolderPath, IFolder folder, ISchemaFileReader schemaFileReader)
        {
            try
            {
                var files = folder.EnumerateFiles("*").ToList();
                // Same lookup order as the schema: Data.xlsx wins over Data.csv, and a missing
                // pair throws. Either reader receives the schema reader and the Images folder
                // path.
                var xlsxFile = files
                              .SingleOrDefault(f => f.Name == "Data.xlsx");

                if (xlsxFile != null)
                {
                    return new DataXlFileReader(xlsxFile, schemaFileReader, imagesFolderPath);
                }

                return new DataCsvFileReader(files.Single(f => f.Name == "Data.csv"), schemaFileReader, imagesFolderPath);
            }
            catch (Exception e)
            {
                // The retry factory reuses the schema reader passed in rather than reading
                // SchemaFileReader again.
                _dataFileReader = new Lazy<IDataFileReader>(() => GetDataFileReader(imagesFolderPath, folder, schemaFileReader));
                throw e.Capture();
            }
        }
    }
}
