/*
 * Builds and caches one SharePointContextWrapper per library URL in each of three separate caches
 * (library, customisation, auto-update), and runs authentication on them. Every Build* method goes
 * through GetFromCacheOrBuild. That method creates a wrapper the first time a URL is requested and
 * authenticates the cached wrapper on every request. Interaction is allowed only when the
 * configured behaviour permits it for the request's reason. AuthenticateContexts first fills the
 * cache chosen by the reason, then re-authenticates that URL in all three caches, while
 * DisconnectAllContextsAsync clears stored MSAL tokens before resetting every cached wrapper.
 */
namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Threading.Tasks;

    using LorviLin.Common.SharePoint.Authentication;

    using StructuredPath = LorviLin.Common.Helpers.StructuredPath;
    using SharePointAuthentication = LorviLin.Common.SharePoint.Authentication.SharePointAuthentication;
    using LorviLin.Common.Exceptions;
    using LorviLin.Common.Authentication;
    using LorviLin.Common.Helpers;

    public class SharePointContextFactory
    {
        private readonly IDictionary<CacheType, IDictionary<string, SharePointContextWrapper>>
            _documentLibrariesByCategoryAndUrl =
                new Dictionary<CacheType, IDictionary<string, SharePointContextWrapper>>
                {
                    {
                        CacheType.Library,
                        new ConcurrentDictionary<string, SharePointContextWrapper>(
                            StringComparer.OrdinalIgnoreCase)
                    },
                    {
                        CacheType.Customisation,
                        new ConcurrentDictionary<string, SharePointContextWrapper>(
                            StringComparer.OrdinalIgnoreCase)
                    },
                    {
                        CacheType.AutoUpdate,
                        new ConcurrentDictionary<string, SharePointContextWrapper>(
                            StringComparer.OrdinalIgnoreCase)
                    }
                };

        private readonly InteractiveAuthenticationBehavior _authenticationBehavior;
        private readonly ActiveDirectoryAppConfig _appConfig;

        public SharePointContextFactory(InteractiveAuthenticationBehavior authenticationBehavior,
            ActiveDirectoryAppConfig appConfig)
        {
            _authenticationBehavior = authenticationBehavior;
            _appConfig = appConfig;
        }

        /// <summary>
        /// Customisation goes to the customisation cache, and the five startup, pane, settings and
        /// slide reasons go to the library cache. Any other value, including ReasonType.AutoUpdate,
        /// reaches the default branch and throws InvalidEnumArgumentException.
        /// </summary>
        private void AddInCache(StructuredPath repositoryPath, ReasonType reason, PathType pathType)
        {
            switch (reason)
            {
                case ReasonType.Customisation:
                    BuildForCustomization(repositoryPath, pathType);
                    break;
                case ReasonType.StartupForLibrary:
                case ReasonType.StartupForTombstones:
                case ReasonType.LibraryPaneLoading:
                case ReasonType.Settings:
                case ReasonType.SlideCheck:
                    BuildForLibrary(repositoryPath, pathType);
                    break;
                default:
                    throw new InvalidEnumArgumentException(reason.ToString());
            }
        }

        /// <summary>
        /// Unlike the other two builders, this one derives the path type from the URL itself
        /// instead of taking it from the caller.
        /// </summary>
        public SharePointContextWrapper BuildForAutoUpdate(StructuredPath repositoryPath)
        {
            PathType pathType = PathHelper.ResolvePathType(repositoryPath.PathAsString);
            return GetFromCacheOrBuild(CacheType.AutoUpdate, repositoryPath, createList: false, createField: false, reason: ReasonType.AutoUpdate, pathType: pathType);
        }

        /// <summary>
        /// This is the only builder that passes createField: true, and none of the builders passes
        /// createList: true.
        /// </summary>
        public SharePointContextWrapper BuildForCustomization(StructuredPath repositoryPath, PathType pathType)
        {
            return GetFromCacheOrBuild(CacheType.Customisation, repositoryPath, createList: false, createField: true, reason: ReasonType.Customisation, pathType: pathType);
        }

        public SharePointContextWrapper BuildForLibrary(StructuredPath repositoryPath, PathType pathType)
        {
            return GetFromCacheOrBuild(CacheType.Library, repositoryPath, createList: false, createField: false, reason: ReasonType.StartupForLibrary, pathType: pathType);
        }

        /// <summary>
        /// The URL is authenticated once inside GetFromCacheOrBuild, under that builder's fixed
        /// reason, and then again in the loop under the caller's reason. The loop visits every
        /// cache, but Authenticate skips any cache with no entry for this URL. Wrappers made
        /// earlier by other builders for the same URL are therefore refreshed too.
        /// </summary>
        public void AuthenticateContexts(StructuredPath repositoryPath, ReasonType reason, PathType pathType)
        {
            string libraryUrl = repositoryPath.PathAsString;

            AddInCache(repositoryPath, reason, pathType);

            foreach (IDictionary<string, SharePointContextWrapper> cache in _documentLibrariesByCategoryAndUrl.Values)
            {
                Authenticate(libraryUrl, _appConfig, cache, _authenticationBehavior.CanInteract(reason));
            }
        }

        /// <summary>
        /// Stored MSAL tokens are deleted first, and then each cached wrapper is reset. Wrappers
        /// stay in their caches, so later Build* calls reuse the reset instances instead of
        /// creating new ones.
        /// </summary>
        public async Task DisconnectAllContextsAsync()
        {
            await SharePointAuthentication.DeleteAllMsalTokensAsync(_appConfig);
            // ToList takes a snapshot of the wrappers from all three caches before any reset runs.
            foreach (SharePointContextWrapper context in _documentLibrariesByCategoryAndUrl.Values
                .SelectMany(d => d.Values).ToList())
            {
                context.ResetContext();
            }
        }

        /// <summary>
        /// A wrapper is created only when the URL is absent from the chosen cache, but
        /// authentication runs on every call. As a result, each request re-authenticates the cached
        /// wrapper, with canInteract decided by the reason passed in and not by the cache type.
        /// </summary>
        internal SharePointContextWrapper GetFromCacheOrBuild(CacheType cacheType, StructuredPath repositoryPath, bool createList, bool createField, ReasonType reason, PathType pathType)
        {
            IDictionary<string, SharePointContextWrapper> cache = _documentLibrariesByCategoryAndUrl[cacheType];

            string libraryUrl = repositoryPath.PathAsString;
            if (!cache.ContainsKey(libraryUrl))
            {
                cache[libraryUrl] = Build(createList, createField, libraryUrl, pathType);
            }

            Authenticate(libraryUrl, _appConfig, cache, _authenticationBehavior.CanInteract(reason));

            return cache[libraryUrl];
        }

        /// <summary>
        /// Any failure while parsing the URL or constructing the wrapper is rethrown as
        /// ErrorMessageException, carrying the original exception as inner exception.
        /// </summary>
        private SharePointContextWrapper Build(bool createList, bool createField, string libraryUrl, PathType pathType)
        {
            string siteUrl = null;
            string libraryName = null;
            try
            {
                SharePointUrlParser sharePointUrlParser = new SharePointUrlParser(libraryUrl);
                siteUrl = sharePointUrlParser.GetSiteCollectionUrl();
                libraryName = sharePointUrlParser.GetLibraryName();

                // Default network credentials are used only for the SharePointOnPremises and
                // AzureBlob path types; every other path type leaves that flag false. The
                // authentication provider is created with delayUserInteractionAuth set to false.
                return new SharePointContextWrapper(
                    createField: createField, 
                    createList: createList,
                    libraryFieldName: "lorvilin", 
                    accessAuthenticationProvider: new SharePointAuthenticationProvider(
                        appConfig: _appConfig,
                        delayUserInteractionAuth: false),
                    siteCollection: siteUrl,
                    listTitle: libraryName,
                    shouldUseDefaultNetworkCredentialsForAuthentication: pathType == PathType.SharePointOnPremises || pathType==PathType.AzureBlob);
            }
            catch (System.Exception ex)
            {
                // siteUrl and libraryName are assigned in that order. If the parser fails before
                // either is set, the interpolated message shows empty quotes for whichever is
                // still null.
                throw new ErrorMessageException($"[ConfigUpdate] Could not access folder '{libraryName}' of the SharePoint site '{siteUrl}'", ex);
            }
        }

        /// <summary>
        /// Does nothing when the cache has no wrapper for the URL. Otherwise it builds a fresh
        /// SharePointAuthentication around the cached wrapper on each call.
        /// </summary>
        private static void Authenticate(string libraryUrl, ActiveDirectoryAppConfig appConfig, IDictionary<string, SharePointContextWrapper> cache, bool canInteract)
        {
            if (cache.TryGetValue(libraryUrl, out SharePointContextWrapper cachedWrapper))
            {
                new SharePointAuthentication(cachedWrapper, appConfig, canInteract).AuthenticateContext();
            }
        }

        internal enum CacheType
        {
            Library,
            Customisation,
            AutoUpdate
        }
    }
}
