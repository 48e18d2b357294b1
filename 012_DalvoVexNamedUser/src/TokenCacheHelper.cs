/*
 * Keeps an MSAL token cache in one file encrypted with DPAPI for the current Windows user. Bind
 * hooks two callbacks into the cache: before each access the file, if present, is decrypted and
 * merged in; after an access that changed the cache, it is serialized, encrypted and written over
 * the file. Both paths take the same lock.
 */
using Microsoft.Identity.Client;
using System.IO;
using System.Security.Cryptography;

namespace DalvoVex.NamedUser
{
    /// <summary>
    ///     Manage TokenCache for MSAL
    /// </summary>
    internal class TokenCacheHelper
    {
        #region Fields.

        /// <summary>
        /// The lock belongs to this instance, so two helpers on the same path don't exclude each
        /// other.
        /// </summary>
        private readonly object FileLock = new object();

        private string cacheFilePath = string.Empty;

        private string clientId = string.Empty;

        #endregion

        #region Constructors.

        internal TokenCacheHelper(
            string clientId,
            string cacheFilePath)
        {
            this.clientId = clientId;
            this.cacheFilePath = cacheFilePath;
        }

        #endregion

        #region Methods.

        private void BeforeAccessNotification(
            TokenCacheNotificationArgs args)
        {
            // With no file, null is passed and nothing is loaded; the false argument keeps
            // existing in-memory entries instead of clearing them first.
            lock (FileLock)
            {
                // reading from the cache
                args.TokenCache.DeserializeMsalV3(File.Exists(cacheFilePath)
                    ? ProtectedData.Unprotect(
                        File.ReadAllBytes(cacheFilePath), null, DataProtectionScope.CurrentUser)
                    : null, false);
            }
        }

        private void AfterAccessNotification(
            TokenCacheNotificationArgs args)
        {
            // if the access operation resulted in a cache update
            if (args.HasStateChanged)
            {
                // Reached only when the access changed the cache, so plain reads cause no disk
                // write.
                lock (FileLock)
                {
                    // reflect changes in the persistent store.
                    File.WriteAllBytes(cacheFilePath,
                        ProtectedData.Protect(
                            args.TokenCache.SerializeMsalV3(), null, DataProtectionScope.CurrentUser));
                }
            }
        }

        internal void Bind(
            ITokenCache tokenCache)
        {
            // Until this runs, the cache lives only in memory and nothing is read from or written
            // to the file.
            tokenCache.SetBeforeAccess(BeforeAccessNotification);
            tokenCache.SetAfterAccess(AfterAccessNotification);
        }
        #endregion
    }
}
