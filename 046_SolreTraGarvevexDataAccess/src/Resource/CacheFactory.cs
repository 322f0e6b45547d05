/*
 * Provides lazily created single instances of the factory and of one device cache that reads the
 * device packages folder. LazyInitializer creates each instance on first read. If two threads
 * race, both may build one, but only one is stored and every caller gets that one.
 */
using System.Threading;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.Garvevex.DataAccess.Resource;

namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>Holds the one device package cache, over the device packages folder.</summary>
    internal class CacheFactory
    {
        private static CacheFactory instance;
        private DeviceData.DeviceCache deviceCache;

        internal static CacheFactory Instance
        {
            get { return LazyInitializer.EnsureInitialized(ref instance, () => new CacheFactory()); }
        }

        internal DeviceData.DeviceCache DeviceCache
        {
            get
            {
                // Configuration.DevicePackagesPath is read only once, at the first access. A later
                // change to it does not reach the cache that is already stored.
                return LazyInitializer.EnsureInitialized(ref deviceCache,
                    () => new DeviceData.DeviceCache(new DirectoryResourceLoadStrategy(Configuration.DevicePackagesPath)));
            }
        }
    }
}
