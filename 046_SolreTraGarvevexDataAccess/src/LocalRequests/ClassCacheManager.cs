using System.IO;
using System.Linq;
using System.Xml;
using System;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    public static class ClassCacheManager
    {
        /// <summary>
        /// The current model for the device (or loaded data)
        /// </summary>
        private static ClassCache loadedCache;
        
        /// <summary>
        /// The class cache currently loaded
        /// </summary>
        internal static ClassCache LoadedCache
        {
            get
            {
                // If there is no loaded cache or it isn't loaded yet, load and return the current one
                if (loadedCache == null || loadedCache.Loaded == false)
                {
                    // Whenever nothing is loaded, this goes through CurrentCache, which may
                    // replace the cache with one for the current versions.
                    return CurrentCache;
                }

                // Otherwise return the loaded cache
                return loadedCache;
            }
        }

        /// <summary>
        /// Get the class cache for the current device
        /// </summary>
        public static ClassCache CurrentCache
        {
            get
            {
                LoadCurrentCache();
                return loadedCache;
            }
        }

        /// <summary>
        /// Load the current cache version using the BehaviorProvider or the standards directory
        /// </summary>
        public static void LoadCurrentCache()
        {
            // If a behavior provider is present, use it to get the current versions
            if (DataAccess.BehaviorProvider != null)
            {
                int deviceFamily;
                int deviceVersion;
                ExtendedVersion standardVersion;

                // The versions come from the provider on every call, so a change there causes a
                // reload on the next access.
                DataAccess.BehaviorProvider.GetCurrentClassCacheVersions(out deviceFamily, out deviceVersion, out standardVersion);

                LoadCache(deviceFamily, deviceVersion, standardVersion);
            }
            else
            {
                // Get the latest standard in the standards directory
                ExtendedVersion standardVersion = GetLatestClassCacheVersion();

                // Without a provider, family and version are 0 and only the newest standard file
                // decides the cache. If the directory holds no parseable file, the version is null
                // and the equality check in LoadCache will throw once a cache exists.
                LoadCache(0, 0, standardVersion);
            }
        }

        /// <summary>
        /// Load a generic class cache from file
        /// </summary>
        public static void LoadCache(int deviceFamily, int deviceVersion, ExtendedVersion standardVersion)
        {
            // If there is an existing cache for other versions, unload it ...
            if (loadedCache != null && 
                !(loadedCache.DeviceFamily == deviceFamily &&
                  loadedCache.DeviceVersion == deviceVersion &&
                  loadedCache.StandardVersion.Equals(standardVersion)))
            {
                // Unload the current cache
                Unload();

                // Create a new cache
                loadedCache = new ClassCache(deviceFamily, deviceVersion, standardVersion);
            }

            // If a cache does not exist, create a dummy
            if (loadedCache == null)
            {
                // The cache object is created before its file is read. If the read fails, it stays
                // unloaded and the next access retries.
                loadedCache = new ClassCache(deviceFamily, deviceVersion, standardVersion);
            }

            if (!loadedCache.Loaded)
            {
                var classCacheDoc = new XmlDocument();

                // Any failure here, such as a missing file or bad XML, reaches the caller and
                // leaves loadedCache unloaded.
                using (var stream = GetClassCache(deviceFamily, deviceVersion, standardVersion))
                {
                    classCacheDoc.Load(stream);
                }

                loadedCache.Load(classCacheDoc);
            }
        }

        /// <summary>
        /// Get the class cache file from the behavior provider or the standards directory
        /// </summary>
        /// <returns></returns>
        internal static Stream GetClassCache(int deviceFamily, int deviceVersion, ExtendedVersion standardVersion)
        {
            // If a BehaviorProvider is present, let it supply the stream
            if (DataAccess.BehaviorProvider != null)
            {
                return DataAccess.BehaviorProvider.GetClassCache(deviceFamily, deviceVersion, standardVersion);
            }

            // Generate a filename to load
            var file = Path.Combine(Configuration.ClassCacheDirectory, string.Format("classCache{0}.xml", standardVersion.ToString(2)));

            // Check whether the file exists and return it
            if (File.Exists(file))
            {
                return File.OpenRead(file);
            }

            // No class cache file for this version
            throw new FileNotFoundException();
        }

        /// <summary>
        /// Get the latest class cache available in the standards directory
        /// </summary>
        /// <returns></returns>
        internal static ExtendedVersion GetLatestClassCacheVersion()
        {
            var cacheDir = Configuration.ClassCacheDirectory;

            var versions =
                Directory.GetFiles(cacheDir, "classCache*.xml")
                    .Select(filePath => ParseVersionFromFile(filePath))
                    .Where(v => v != null);

            // Max relies on ExtendedVersion being comparable; an empty directory gives null.
            return (versions.Any() ? versions.Max() : null);
        }

        /// <summary>
        /// Parse the file name to get the version information
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        private static ExtendedVersion ParseVersionFromFile(string filePath)
        {
            ExtendedVersion parsedVersion;

            // "classCache" is removed from the file name and the rest is parsed, so
            // "classCache2.5" parses "2.5".
            if (!ExtendedVersion.TryParse(Path.GetFileNameWithoutExtension(filePath).Replace("classCache", string.Empty), out parsedVersion))
            {
                return null;
            }

            return parsedVersion;
        }

        /// <summary>
        /// Unload the current loaded cache if it is loaded
        /// </summary>
        internal static void Unload()
        {
            if (loadedCache != null)
            {
                loadedCache.Unload();
                // After this, the next access goes through LoadedCache or CurrentCache, which
                // builds and loads a new cache.
                loadedCache = null;
            }
        }
    }
}
