/*
 * Keeps an MSAL token cache in one file, encrypted with DPAPI for the current Windows user. Bind
 * registers two callbacks: before each cache access, the file is decrypted and loaded into the
 * cache if it exists. After an access that changed state, the serialized cache is encrypted and
 * overwrites the file.
 */
using System.IO;
using System.Security.Cryptography;
using Microsoft.Identity.Client;

namespace DalvoVex.NamedUser
{
    /// <summary>
    /// Token cache helper
    /// </summary>
    internal class TokenCacheHelper
    {
        /// <summary>
        /// Path to the token cache
        /// </summary>
        private string cacheFilePath = string.Empty;

        private string clientId = string.Empty;
        /// <summary>
        /// The lock belongs to this instance, so it serializes file reads and writes only among
        /// this helper's callbacks.
        /// </summary>
        private readonly object FileLock = new object();

        internal TokenCacheHelper(string clientId, string cacheFilePath)
        {
            this.clientId = clientId;
            this.cacheFilePath = cacheFilePath;
        }

        private void BeforeAccessNotification(TokenCacheNotificationArgs args)
        {
            lock (FileLock)
            {
                // With no file, null is passed, and shouldClearExistingCache false keeps entries
                // already in memory.
                args.TokenCache.DeserializeMsalV3(File.Exists(cacheFilePath)
                    ? ProtectedData.Unprotect(File.ReadAllBytes(cacheFilePath),
                                              null,
                                              DataProtectionScope.CurrentUser)
                    : null, shouldClearExistingCache: false);
            }
        }

        private void AfterAccessNotification(TokenCacheNotificationArgs args)
        {
            // if the access operation resulted in a cache update
            if (args.HasStateChanged)
            {
                lock (FileLock)
                {
                    // The whole file is replaced each time, so it holds the latest full cache
                    // rather than only the changes.
                    File.WriteAllBytes(cacheFilePath, ProtectedData.Protect(args.TokenCache.SerializeMsalV3(),
                                                                           null,
                                                                           DataProtectionScope.CurrentUser)
                    );
                }
            }
        }

        /// <summary>
        /// Bind event for both Before and after, in case the cache doesn't exist.
        /// </summary>
        internal void Bind(ITokenCache tokenCache)
        {
            tokenCache.SetBeforeAccess(BeforeAccessNotification);
            tokenCache.SetAfterAccess(AfterAccessNotification);
        }
    }
}
