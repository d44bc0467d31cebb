using System;
using System.Web;
using System.Web.Caching;
using System.Web.Compilation;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Caches items in memory separated by logical boundaries
    /// </summary>
    /// <remarks>
    /// For now items are cached in ASP.NET Cache objects
    /// but this semantics allow us to replace the caching
    /// implementaion at a later stage.
    /// </remarks>
    public class CachingService
    {
        /// <summary>
        /// Kept only so an HttpRuntime is constructed once when no request context exists.
        /// </summary>
        private static HttpRuntime httpRuntime;

        /// <summary>
        /// Provides the current cache.
        /// </summary>
        /// <value>The current cache.</value>
        private static Cache CurrentCache
        {
            get
            {
                if (HttpContext.Current != null && HttpContext.Current.Cache != null)
                {
                    return HttpContext.Current.Cache;
                }
                else
                {
                    if (httpRuntime == null)
                    {
                        httpRuntime = new HttpRuntime();
                    }
                    return HttpRuntime.Cache;
                }
            }
        }

        /// <summary>
        /// Returns whether an element is cached in a logical group or not
        /// </summary>
        /// <param name="key">Which key to check if exists</param>
        /// <returns>true if the item is present in the cache</returns>
        public static bool IsCached(string key)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            // A stored null is treated the same as a missing key.
            if (CurrentCache[key] == null)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Retrieves a cached copy of an item identified by the key
        /// </summary>
        /// <param name="key">Item to retrieve</param>
        /// <returns>object instance from the cache</returns>
        public static object GetCacheCopy(string key)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }
            // Returns null when the key is absent; the cache holds the object reference itself,
            // not a copy.
            return CurrentCache[key];
        }

        /// <summary>
        /// Puts a copy of the item in the cache
        /// </summary>
        /// <param name="key">Key that identifies this item</param>
        /// <param name="item">item to cache</param>
        public static void SetCacheCopy(string key, object item)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }
            // The existing entry is removed before the new one is inserted.
            ClearCachedCopy(key);
            // Inserted with no expiry or dependency, though the cache may still evict it under
            // memory pressure.
            CurrentCache.Insert(key, item);
        }

        /// <summary>
        /// Clears a single cached copy of the object
        /// </summary>
        /// <param name="key">Cache item to clear</param>
        public static void ClearCachedCopy(string key)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }
            CurrentCache.Remove(key);
        }
    }
}
