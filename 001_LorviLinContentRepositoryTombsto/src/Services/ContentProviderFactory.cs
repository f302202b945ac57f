/*
 * Chooses and builds the data-source connector behind a content provider from a single address. A
 * factory is created with the address and given storage-wrapper factories and an OAuth
 * configuration through the With methods; CreateFromContentSource wires all three. Build then
 * classifies the address, creates the matching connector and wraps it in a ContentProvider
 * together with its item type. Brandfetch and Getty sources yield images, while Pitchly, the
 * LorviLin API, blob storage, SharePoint and the local file system yield shapes. Classification
 * reads and also rewrites the shared _uri field.
 */
using System;
using LorviLin.Common.Authentication;
using LorviLin.Common.Network;
using LorviLin.Common.Helpers;
using LorviLin.Common.Extensions;
using LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch;
using LorviLin.Common.Logging;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.Tombstone.Helpers;
using LorviLin.ContentRepository.Tombstone.Connectors.GettyImages;
using LorviLin.ContentRepository.Tombstone.Connectors.File;
using LorviLin.Common.OnlineFileStorage;
using LorviLin.ContentRepository.Tombstone.Connectors.LorviLinApi;
using LorviLin.Common.AzureBlobStorage;
using LorviLin.Common.SharePoint.DocumentLibrary;
using LorviLin.Common.Config;
using System.IO;
using System.Text.RegularExpressions;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    public class ContentProviderFactory
    {
        /// <summary>
        /// Holds the source address, which is replaced by its normalized form once the Brandfetch
        /// and Pitchly checks have failed.
        /// </summary>
        private string _uri;
        /// <summary>
        /// Turns the normalized path into a SharePoint wrapper, and is only called when the address
        /// is a SharePoint path.
        /// </summary>
        private Func<StructuredPath, IOnlineFileStorageWrapper> _sharePointWrapperFactory;
        private Func<StructuredPath, IOnlineFileStorageWrapper> _blobStorageWrapperFactory;
        /// <summary>
        /// Passed as it is to the API and Getty connectors and read as the Pitchly API token. It
        /// stays null if WithOAuthConfig is never called.
        /// </summary>
        private ActiveDirectoryAppConfig _oAuthConfig;

        internal ContentProviderFactory(string uri)
        {
            _uri = uri;
        }

        /// <summary>
        /// Each With method stores its argument and returns the same instance so calls can be
        /// chained, and a later call replaces an earlier value.
        /// </summary>
        internal ContentProviderFactory WithSharePointStorage(Func<StructuredPath, IOnlineFileStorageWrapper> sharePointWrapperFactory)
        {
            _sharePointWrapperFactory = sharePointWrapperFactory;
            return this;
        }

        internal ContentProviderFactory WithAzureBlobStorage(Func<StructuredPath, IOnlineFileStorageWrapper> blobStorageWrapperFactory)
        {
            _blobStorageWrapperFactory = blobStorageWrapperFactory;
            return this;
        }

        internal ContentProviderFactory WithOAuthConfig(ActiveDirectoryAppConfig config)
        {
            _oAuthConfig = config;
            return this;
        }

        /// <summary>
        /// Each call builds a new connector, but classification rewrites _uri, so a second call
        /// starts from the already normalized address.
        /// </summary>
        public IContentProviderReadServiceWithTemplates Build(bool isUserAdmin, UserIdentificationInfoDTO userIdentificationInfoDTO)
        {
            var (connector, itemType) = CreateConnectorAndGetItemType(isUserAdmin, userIdentificationInfoDTO);
            return new ContentProvider(connector, itemType);
        }

        /// <summary>
        /// Order matters. Brandfetch and Pitchly are matched on the raw address, and everything
        /// after on the normalized path. Getty is tested before the API check, so a Getty address
        /// containing "/api/" still gets the Getty connector. Both run before the storage checks,
        /// so any online address containing "/api/" is treated as a LorviLin API.
        /// </summary>
        internal (IConnector connector, ItemType itemType) CreateConnectorAndGetItemType(bool isUserAdmin, UserIdentificationInfoDTO userIdentificationInfoDTO)
        {
            if (IsBrandfetch(_uri))
            {
                return (BrandfetchConnector: new BrandfetchConnector(new BrandfetchProxy(userIdentificationInfoDTO)), ItemType: ItemType.Image);
            }

            if (IsPitchly(_uri))
            {
                return CreatePitchlyConnector();
            }

            // Overwriting the field means every later step receives the normalized form, including
            // the connectors' own address argument and the file-system fallback.
            _uri = _uri.ToStructuredPath().GetNormalizedExpandedPath();

            if (IsGettyImage(_uri))
            {
                return CreateGettyImageConnector();
            }

            if (IsLorviLinApi(_uri))
            {
                return CreateLorviLinApiConnector();
            }

            // Blob storage is tested before SharePoint, so an address that both helpers accept
            // goes to blob storage.
            if (PathHelper.IsAzureBlobStoragePath(_uri))
            {
                var blobStorageConnector = CreateFileConnector("Blob Storage", _blobStorageWrapperFactory, isUserAdmin);
                return (blobStorageConnector, ItemType.Shape);
            }

            if (PathHelper.IsSharePointPath(_uri))
            {
                var sharePointConnector = CreateFileConnector("SharePoint Storage", _sharePointWrapperFactory, isUserAdmin);
                return (sharePointConnector, ItemType.Shape);
            }

            // Any address not matched above is treated as a local path. Its templates are read
            // from its Templates subfolder, and no storage wrapper is passed.
            Log.Info($"Data source detected: file on file system ({_uri})");
            var templateHelper = new LocalContentTemplateHelper(_uri.ToStructuredPath().Combine("Templates").GetNormalizedExpandedPath());
            return (new FileConnector(_uri, templateHelper, isUserAdmin, null), ItemType.Shape);
        }

        private static bool IsBrandfetch(string uri)
        {
            return PathHelper.IsBrandfetchPath(uri);
        }

        private static bool IsPitchly(string uri)
        {
            return PathHelper.IsPitchlyPath(uri);
        }

        private (IConnector connector, ItemType type) CreatePitchlyConnector()
        {
            Log.Info("Data source detected: Pitchly");
            var (workspace, table) = GetPitchlyTokensFromUri();
            // The Pitchly API token comes from the OAuth config's ApplicationId, so the config
            // must be set before Build runs for a Pitchly address.
            var apiToken = _oAuthConfig.ApplicationId;
            // Builds a per-table working folder, ending in DynamicLibraries/Pitchly/tblB2 for
            // table tblB2, whose Templates subfolder holds the local templates.
            var webProviderDirectory = Path.Combine(FileSystem.PowerPointCustomization(fullPath: true), "DynamicLibraries", "Pitchly", table);
            var templateHelper = new LocalContentTemplateHelper(Path.Combine(webProviderDirectory, "Templates"));
            var webProvider = new PitchlyWebProvider(workspace, table, apiToken);
            var fieldFactory = new FieldFactory(table);
            // The connector gets the address exactly as given, because this branch returns before
            // normalization.
            return (new PitchlyConnector(_uri, webProviderDirectory, table, templateHelper, webProvider, fieldFactory), ItemType.Shape);
        }

        private (string workspace, string table) GetPitchlyTokensFromUri()
        {
            // After text containing lowercase pitchly, the pattern takes a segment starting wks
            // followed by one starting tbl. A path ending /wksA1/tblB2 yields ("wksA1", "tblB2").
            var regex = @".*pitchly.*\/(?<workspace>wks\w+)\/(?<table>tbl\w+)";
            var matchedGroups = Regex.Match(_uri, regex).Groups;
            return (matchedGroups["workspace"].Value, matchedGroups["table"].Value);
        }

        private (IConnector connector, ItemType itemType) CreateLorviLinApiConnector()
        {
            Log.Info($"Data source detected: LorviLin API ({_uri})");
            // The stored OAuth config is passed as it is, null included.
            return (connector: new LorviLinApiConnector(_uri, _oAuthConfig), ItemType: ItemType.Shape);
        }

        private (IConnector connector, ItemType itemType) CreateGettyImageConnector()
        {
            Log.Info("Data source detected: Getty Image");
            // A factory from CreateFromContentSource always holds a config object, even when its
            // fields are null, so this check fires only when WithOAuthConfig was skipped or given
            // null.
            if (_oAuthConfig == null)
            {
                throw new ArgumentException("Getty Images requires an OAuth configuration");
            }

            return (connector: new GettyImagesConnector(_oAuthConfig), ItemType: ItemType.Image);
        }

        private FileConnector CreateFileConnector(String storage, Func<StructuredPath, IOnlineFileStorageWrapper> wrapperFactory, bool isUserAdmin)
        {
            Log.Info($"Data source detected: file on {storage} ({_uri})");
            // A missing factory and a factory that returns null both end in the exception below.
            IOnlineFileStorageWrapper storageWrapper = wrapperFactory?.Invoke(_uri.ToStructuredPath());
            if (storageWrapper == null)
            {
                throw new ArgumentException($"{storage} connector requires a storage wrapper");
            }
            // Templates are read from a Templates folder through the same storage wrapper that
            // serves the content.
            var templateHelper = new OnlineFileStorageContentTemplateHelper(storageWrapper, "Templates");
            return new FileConnector(_uri, templateHelper, isUserAdmin, storageWrapper);
        }

        private bool IsGettyImage(string uri)
        {
            // This is a case-insensitive substring test, so any online address that mentions
            // gettyimages anywhere matches.
            return uri.IsOnlinePath()
                && uri.ContainsWithStringComparison("gettyimages", StringComparison.OrdinalIgnoreCase);
        }

        private static bool IsLorviLinApi(string uri)
        {
            return uri.IsOnlinePath()
                && uri.ContainsWithStringComparison("/api/", StringComparison.OrdinalIgnoreCase);
        }

        public static ContentProviderFactory CreateFromContentSource(ContentSource contentSource)
        {
            // AuthenticationApp may be null, in which case the config is still built, with a null
            // tenant, application id and redirect URI.
            var oAuthConfig = new ActiveDirectoryAppConfig(tenant: contentSource.AuthenticationApp?.Tenant,
                applicationId: contentSource.AuthenticationApp?.ApplicationId,
                redirectUri: contentSource.AuthenticationApp?.RedirectUri);

            return new ContentProviderFactory(contentSource.Url)
                .WithOAuthConfig(oAuthConfig)
                .WithSharePointStorage(path => new SharePointDocumentLibraryWrapper(SharePointService.Instance.SharePointContextFactory.BuildForLibrary(path, PathHelper.ResolvePathType(path.PathAsString))))
                .WithAzureBlobStorage(AzureBlobStorageWrapperFactory.BuildAzureBlobStorageWrapper);
        }
    }
}
