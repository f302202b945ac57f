using System;
using System.IO;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Microsoft.Identity.Client;
using LorviLin.Common.Config;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Authentication.Cache
{
    /// <summary>
    /// Keeps an MSAL token cache in a file of the user's LorviLin folder, encrypted for the current
    /// Windows user, so that sign-ins survive the session.
    /// </summary>
    public class TokenCacheHelper
    {
        private static readonly object FileLock = new object();
        private readonly string _cacheFilePath;

        public TokenCacheHelper(string tokenCacheFileName)
        {
            _cacheFilePath = Path.Combine(FileSystem.LorviLinUserFolder.FullName, tokenCacheFileName);
        }

        public void EnableSerialization(ITokenCache tokenCache)
        {
            tokenCache.SetBeforeAccess(BeforeAccessNotification);
            tokenCache.SetAfterAccess(AfterAccessNotification);
        }

        /// <summary>
        /// Runs the action; when it fails, the cache file is deleted so that the next sign-in starts afresh.
        /// </summary>
        public async Task RemoveCacheOnFailureAsync(Func<Task> action)
        {
            try
            {
                await action();
            }
            catch (Exception e)
            {
                Log.Error("Token cache could not be used; it is deleted", e);
                lock (FileLock)
                {
                    File.Delete(_cacheFilePath);
                }
            }
        }

        private void BeforeAccessNotification(TokenCacheNotificationArgs args)
        {
            lock (FileLock)
            {
                byte[] data = null;
                if (File.Exists(_cacheFilePath))
                {
                    data = ProtectedData.Unprotect(File.ReadAllBytes(_cacheFilePath), null, DataProtectionScope.CurrentUser);
                }
                args.TokenCache.DeserializeMsalV3(data);
            }
        }

        private void AfterAccessNotification(TokenCacheNotificationArgs args)
        {
            if (!args.HasStateChanged)
            {
                return;
            }
            lock (FileLock)
            {
                File.WriteAllBytes(_cacheFilePath, ProtectedData.Protect(args.TokenCache.SerializeMsalV3(), null, DataProtectionScope.CurrentUser));
            }
        }
    }
}
