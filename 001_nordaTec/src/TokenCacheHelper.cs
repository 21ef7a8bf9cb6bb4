/*
 * Keeps an MSAL token cache in one file, encrypted with Windows DPAPI for the current user. After
 * EnableSerialization, MSAL loads the file before each cache access and writes it back only when
 * that access changed the cache. A static lock keeps these reads, writes and Clear from
 * overlapping. The path is static, so the most recently constructed helper decides the file for
 * every instance and for Clear.
 */
using System;
using System.IO;
using Microsoft.Identity.Client;
using System.Security.Cryptography;

namespace nordaTec
{
    public class TokenCacheHelper
    {
        public static String CacheFilePath { get; private set; } 
        public string CacheFileName { get; set; } = ".msalcache.bin3";
        public TokenCacheHelper(string pthNfname = "")
        {
            // An empty argument falls back to '.msalcache.bin3', which is relative to the current
            // directory.
            CacheFilePath = string.IsNullOrEmpty(pthNfname) ? CacheFileName : pthNfname;


        }
        // Initializes the cache against a storage mechanism.
        public void EnableSerialization(ITokenCache tokenCache)
        {
            tokenCache.SetBeforeAccess(BeforeAccessNotification);
            tokenCache.SetAfterAccess(AfterAccessNotification);
        }

        private static readonly object FileLock = new object();

        private void BeforeAccessNotification(TokenCacheNotificationArgs args)
        {
            lock (FileLock)
            {
                // When no file exists yet, passing null loads an empty cache.
                args.TokenCache.DeserializeMsalV3(File.Exists(CacheFilePath)
                    ? ProtectedData.Unprotect(File.ReadAllBytes(CacheFilePath), null, DataProtectionScope.CurrentUser)
                    : null);
            }
        }

        private void AfterAccessNotification(TokenCacheNotificationArgs args)
        {
            // if the access operation resulted in a cache update
            if (args.HasStateChanged)
            {
                lock (FileLock)
                {
                    // reflect changesgs in the persistent store
                    File.WriteAllBytes(CacheFilePath,
                        ProtectedData.Protect(args.TokenCache.SerializeMsalV3(), null, DataProtectionScope.CurrentUser));
                }
            }
        }
        public static void Clear()
        {
            lock (FileLock)
            {
                File.Delete(CacheFilePath); // Deletes the file
            }

        }
    }
}
