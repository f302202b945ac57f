/*
 * Holds one SharePoint ClientContext together with the document library it works on, and
 * re-authenticates it on demand. The constructor only builds the context and paths. The list
 * handle stays null until UpdateContext or UpdateContextWithDefaultNetworkCredentials runs
 * UpdateAuthenticatedContext, which can also create the library and a note field. List-based calls
 * go through ExecuteInAuthenticatedContext: after a WebException that is not throttling, it asks
 * the authentication provider to re-authenticate this wrapper, then retries once. Folder and file
 * wrappers share this instance and queue loads on it through the Load and ExecuteQuery
 * pass-throughs.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Net;
using Microsoft.SharePoint.Client;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.Common.SharePoint.Authentication;
using File = Microsoft.SharePoint.Client.File;
using Folder = Microsoft.SharePoint.Client.Folder;

namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    /// <summary>
    /// Wrapper embedding a Sharepoint context, as well as the prerequisite to authenticate the context
    /// </summary>
    public class SharePointContextWrapper : IDisposable
    {
        private const HttpStatusCode TooManyRequests = (HttpStatusCode)429;     //Sharepoint API not define to many request response...
        
        public StructuredPath DocumentLibraryPath { get; }
        private readonly string _libraryFieldName;
        private readonly ClientContext _context;
        /// <summary>
        /// Null until UpdateAuthenticatedContext runs. Methods that use it, such as GetItems and
        /// ListLastModifiedDate, depend on that having happened first.
        /// </summary>
        private List _list;
        private readonly bool _createField;
        private readonly bool _createList;
        private readonly SharePointAuthenticationProvider _accessAuthenticationProvider;
        private readonly string _listTitle;

        public string SiteUrl => _context.Url;
        
        public string RootUrl { get; }

        public bool ShouldUseDefaultNetworkCredentialsForAuthentication { get; }

        /// <summary>
        /// With a timeout, the timeout stays on the shared context for every later request, and the
        /// root folder's server-relative URL is fetched at once. Without one, the unloaded folder
        /// proxy is returned, or null if the list is not set yet.
        /// </summary>
        public Folder RootFolder(int? timeout = null)
        {
            if (timeout.HasValue)
            {
                _context.RequestTimeout = timeout.Value;
                _context.Load(_list, l => l.RootFolder);
                _context.Load(_list.RootFolder, f => f.ServerRelativeUrl);
                _context.ExecuteQuery();
            }
            
            return _list?.RootFolder;
        }

        public DateTime ListLastModifiedDate()
        {
            return ExecuteInAuthenticatedContext(() =>
            {
                LoadOnList(l => l.LastItemModifiedDate);
                ExecuteQuery();
                return _list.LastItemModifiedDate;
            });
        }

        #region Constructor

        public SharePointContextWrapper(
            bool createField,
            bool createList,
            string libraryFieldName,
            SharePointAuthenticationProvider accessAuthenticationProvider,
            string siteCollection,
            string listTitle,
            bool shouldUseDefaultNetworkCredentialsForAuthentication)
        {
            if (string.IsNullOrWhiteSpace(siteCollection))
            {
                throw new ArgumentException("Value cannot be null or whitespace.", nameof(siteCollection));
            }

            if (string.IsNullOrWhiteSpace(listTitle))
            {
                throw new ArgumentException("Value cannot be null or whitespace.", nameof(listTitle));
            }

            // Becomes the base that GetFolderByServerRelativePath and GetFileByServerRelativeUrl
            // combine with relative paths.
            DocumentLibraryPath = siteCollection
                .ToStructuredPath()
                .Combine(listTitle);
            _createField = createField;
            _createList = createList;
            _libraryFieldName = libraryFieldName;
            _accessAuthenticationProvider = accessAuthenticationProvider;
            _context = TokenHelper.GetClientContext(siteCollection);
            _listTitle = listTitle;
            ShouldUseDefaultNetworkCredentialsForAuthentication = shouldUseDefaultNetworkCredentialsForAuthentication;
            RootUrl = GetRootUrl(siteCollection);
        }

        
        
        /// <summary>
        /// Keeps only the scheme and host, joined by "://". The port, path and query of the site
        /// collection URL are dropped, so a URL with a non-default port yields a root without that
        /// port.
        /// </summary>
        private static string GetRootUrl(string siteCollection)
        {
            var uri = new Uri(siteCollection);
            return string.Join("://", uri.Scheme, uri.Host);
        }
        
        #endregion

        /// <summary>
        /// Try to execute the SharePoint context after checking that the token is not expired
        /// If it is, get a new token from the 'accessAuthenticationProvider' and update the context before executing
        /// </summary>
        private T ExecuteInAuthenticatedContext<T>(
            Func<T> function)
        {
            // The first ExecuteQuery sends any queued requests, so an expired token fails here
            // before the function runs. If the function itself throws a WebException, it runs a
            // second time after re-authentication.
            try
            {
                _context.ExecuteQuery();
                return function();
            }
            catch (WebException e)
            {
                var response = e.Response as HttpWebResponse;
                // Throttling (503 or 429) is passed straight to the caller, because a new token
                // would not help.
                if (IsTrafficBeingThrottled(response))
                    throw;
                
                if(response != null)
                    Log.Error($"[SharePoint] Query failed with response '{response}'");

                Log.Error($"[SharePoint] Getting a new token for {DocumentLibraryPath}.");
                
                // The provider is handed this wrapper so it can call UpdateContext or
                // UpdateContextWithDefaultNetworkCredentials. Those calls re-resolve the list
                // before the retry below. If the retry fails, its exception propagates.
                _accessAuthenticationProvider.AuthenticateContext(this);
            }

            return function();
        }

        public static bool IsTrafficBeingThrottled(HttpWebResponse response) 
            => response != null && (response.StatusCode == HttpStatusCode.ServiceUnavailable || response.StatusCode == TooManyRequests);

        private void ExecuteInAuthenticatedContext(
            Action function)
            => ExecuteInAuthenticatedContext<object>(() =>
            {
                function();
                return null;
            });
        
        /// <summary>
        /// Clears the access token on the context, so the next request fails authentication and
        /// triggers the refresh path.
        /// </summary>
        public void ResetContext() 
            => TokenHelper.UpdateContextWithAccessToken(_context, null);

        /// <summary>
        /// Check that we can access a single property of a SharePoint list
        /// By doing that, we check that the list indicated by the relative url passed as parameter exists
        /// </summary>
        /// <param name="context">The SharePoint context that we want to load the list from</param>
        /// <param name="listTitle">The name of the SharePoint list</param>
        /// <returns>True only if the SharePoint list info can be accessed</returns>
        private static bool DoesListExist(ClientContext context, string listTitle)
        {
            var list = context.Web.Lists.GetByTitle(listTitle);
            try
            {
                // Loading any property forces the server to resolve the title. An exception of any
                // kind is treated as "does not exist".
                context.Load(list, l => l.LastItemModifiedDate);
                context.ExecuteQuery();
                return true;
            }
            catch
            {
                return false;
            }
        }

        private static List CreateOrGetDocumentLibrary(
            ClientContext context,
            string listTitle,
            bool createList)
        {       
            // When creation is disabled, the list is returned as a lazy proxy without checking
            // that it exists, so a missing list only surfaces on a later query.
            if (!createList || DoesListExist(context, listTitle))
            {
                return context.Web.Lists.GetByTitle(listTitle);
            }
            
            var newDocumentLib = new ListCreationInformation
            {
                Title = listTitle,
                Description = "",
                TemplateType = 101  //document library: https://docs.microsoft.com/en-us/previous-versions/office/sharepoint-server/dd458451(v=office.12)
            };
            var documentLibrary = context.Web.Lists.Add(newDocumentLib);
            context.ExecuteQuery();
            return documentLibrary;
        }

        private void CreateFieldIfNecessary(string fieldName)
        {
            var fieldCollection = _list.Fields;
            _context.Load(fieldCollection);
            _context.ExecuteQuery();

            // The comparison is an exact, case-sensitive match on internal names. An existing
            // field with the same display name but a different internal name does not stop the
            // add.
            if (fieldCollection.Select(f => f.InternalName).ToList().Any(n => n == fieldName)) 
                return;
            
            // The Note type is a multi-line text field. The same value is used for display and
            // internal name.
            var xmlFiedMultipleLine =
                $@"<Field Type='Note' DisplayName='{fieldName}' Name='{fieldName}' />";
            fieldCollection.AddFieldAsXml(
                xmlFiedMultipleLine,
                true,
                AddFieldOptions.AddFieldToDefaultView);
            _context.Load(fieldCollection);
            _context.ExecuteQuery();
        }

        public void DeleteList()
        {
            ExecuteInAuthenticatedContext(() =>
            {
                _context.Web.Lists.GetByTitle(_listTitle).DeleteObject();
                _context.ExecuteQuery();
            });
        }
        
        public string GetUserName()
        {
            try
            {
                _context.Load(_context.Web.CurrentUser);
                _context.ExecuteQuery();
                // Keeps the text after the last '|', so a login name such as a|b|c yields c. On
                // any failure the error is logged and an empty string is returned.
                return _context.Web.CurrentUser.LoginName.Split('|').Last();
            }
            catch (Exception ex)
            {
                Log.Error("Could not get current SharePoint user name (" + ex.Message + ")");
                return string.Empty;
            }
        }
        
        public void UpdateContext(string accessToken, string appId)
        {
            // A null token leaves the context and the list handle unchanged.
            if (accessToken == null) return;

            TokenHelper.UpdateContextWithAccessToken(_context, accessToken);
            UpdateAuthenticatedContext();

            // The user agent is set after the list is resolved, so the resolving requests go out
            // without it.
            TokenHelper.SetUserAgent(_context, appId);
        }

        public void UpdateContextWithDefaultNetworkCredentials()
        {
            var networkCredentials = CredentialCache.DefaultNetworkCredentials;
            // Switches to Windows-integrated authentication with the process's current credentials
            // instead of a bearer token.
            _context.AuthenticationMode = ClientAuthenticationMode.Default;
            _context.Credentials = networkCredentials;
            UpdateAuthenticatedContext();
        }

        private void UpdateAuthenticatedContext()
        {
            _list = CreateOrGetDocumentLibrary(_context, _listTitle, _createList);

            // Field creation also waits for IsUserAuthenticated, which sends the queued list
            // request first.
            if (_createField && IsUserAuthenticated())
            {
                CreateFieldIfNecessary(_libraryFieldName);
            }
        }
        
        public ListItemCollection GetItems(CamlQuery camlQuery)
        {
            return ExecuteInAuthenticatedContext(() =>
            {
                var items = _list.GetItems(camlQuery);
                _context.Load(items);
                _context.ExecuteQuery();
                return items;
            });
        }

        public void Dispose()
        {
            _context.Dispose();
        }

        public Folder GetFolderByServerRelativePath(UrlLikePath relativePath)
        {
            return ExecuteInAuthenticatedContext(() =>
            {
                // The combined library path is passed as-is to GetFolderByServerRelativeUrl. The
                // folder is only a proxy, and nothing about it is loaded here.
                var sharePointRelativePath = DocumentLibraryPath.Combine(relativePath).ToString();
                return _context.Web.GetFolderByServerRelativeUrl(sharePointRelativePath);
            });
        }

        public File GetFileByServerRelativeUrl(UrlLikePath relativePath)
        {
            return ExecuteInAuthenticatedContext(() =>
            {
                // The Uri constructor requires an absolute address, and AbsolutePath strips scheme
                // and host to leave the server-relative part that the API expects.
                var sharePointRelativeAddressUri = new Uri(DocumentLibraryPath.Combine(relativePath).ToString());
                var sharePointRelativeAddress = sharePointRelativeAddressUri.AbsolutePath;
                var requestedFile = _context.Web.GetFileByServerRelativeUrl(sharePointRelativeAddress);
                return ReturnOnlyExistingFile(requestedFile);
            });
        }

        /// <summary>
        /// Returns null both when Exists is false and when the server reports a
        /// FileNotFoundException by type name. Other server errors are rethrown.
        /// </summary>
        private File ReturnOnlyExistingFile(File file)
        {
            _context.Load(file, f => f.Exists);
            
            try
            {
                _context.ExecuteQuery();
                return file.Exists ? file : null;
            }
            catch (ServerException ex)
            {
                if (ex.ServerErrorTypeName == typeof(System.IO.FileNotFoundException).FullName)
                    return null;
                throw;
            }
        }

        public void Load(File file, params Expression<Func<File, object>>[] retrievals)
        {
            _context.Load(file, retrievals);
        }
        
        public void Load(Folder folder, params Expression<Func<Folder, object>>[] retrievals)
        {
            _context.Load(folder, retrievals);
        }

        public void ExecuteQuery()
        {
            _context.ExecuteQuery();
        }

        /// <summary>
        /// Sends queued requests and reports a missing target as false instead of an exception. Any
        /// other server error still propagates.
        /// </summary>
        public bool ExecuteQueryIfElementFound()
        {
            try
            {
                _context.ExecuteQuery();
                return true;
            }
            catch (ServerException ex)
            {
                if (ex.ServerErrorTypeName == typeof(System.IO.FileNotFoundException).FullName)
                    return false;
                throw;
            }
        }

        private void LoadOnList(Expression<Func<List, object>> retrievals)
        {
            _context.Load(_list,  retrievals);
        }

        public void Load(FolderCollection folders)
        {
            _context.Load(folders);
        }

        public void Load(ListItemCollection listItems)
        {
            _context.Load(listItems);
        }

        /// <summary>
        /// Any failure of the absolute lookup, not only "not found", falls back to resolving the
        /// path relative to the library. In that case, a missing file yields null.
        /// </summary>
        public File GetFileByUrl(string fileUrl) 
        {
            File file;
            try
            {
                file = _context.Web.GetFileByUrl(fileUrl);
                _context.ExecuteQuery();
            }
            catch
            {
                //try again using relative address
                var fileStructuredPath = fileUrl.ToStructuredPath();
                file = GetFileByServerRelativeUrl((UrlLikePath)(object)fileStructuredPath.RelativePathFrom(DocumentLibraryPath));
            }

            return file;
        }


        public bool IsUserAuthenticated()
        {
            try
            {
                // With default network credentials, no request is sent, and the result only
                // reflects whether the list handle was resolved.
                if (!ShouldUseDefaultNetworkCredentialsForAuthentication)
                {
                    _context.ExecuteQuery();
                }
                return _list != null;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Mirrors IsUserAuthenticated but logs instead of returning a result. The token path logs
        /// a failed query, and the default-credentials path logs when the list is unresolved.
        /// </summary>
        public void LogIfUnauthenticated()
        {
            if (!ShouldUseDefaultNetworkCredentialsForAuthentication)
            {
                try
                {
                    _context.ExecuteQuery();
                }
                catch (Exception e)
                {
                    Log.Error("SharePoint authentication failed", e);
                }
            }
            else if (_list == null)
            {
                Log.Error("Cannot access list for onpremise SharePoint");
            }
        }

    }
}
