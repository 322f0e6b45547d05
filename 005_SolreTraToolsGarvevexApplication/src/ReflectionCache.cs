namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;

    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Garvevex.Plugins.Fixes;

    /// <summary>
    /// Holds a cache of types looked up through reflection.
    /// </summary>
    internal class ReflectionCache
    {
        #region Fields

        /// <summary>
        /// The cache of fixes.
        /// </summary>
        private static List<Type> _FixTypesCache;

        /// <summary>
        /// Holds the cache of classids to block types with primitive attributes.
        /// </summary>
        private static Dictionary<ClassSet, Type> _PrimitiveBlockTypes;

        #endregion

        #region Properties

        /// <summary>
        /// Gets the cache of fixes.
        /// </summary>
        internal static IEnumerable<Type> FixTypesCache
        {
            get
            {
                // The two caches are filled together by one scan, so whichever property is read
                // first loads both.
                if (_FixTypesCache == null)
                {
                    LoadCache();
                }

                return _FixTypesCache;
            }
        }

        /// <summary>
        /// Gets the cache of primitive block types.
        /// </summary>
        internal static IReadOnlyDictionary<ClassSet, Type> PrimitiveBlockTypes
        {
            get
            {
                if (_PrimitiveBlockTypes == null)
                {
                    LoadCache();
                }

                return _PrimitiveBlockTypes;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Builds the type/class caches.
        /// </summary>
        private static void LoadCache()
        {
            List<Type> fixCache = new List<Type>();
            Dictionary<ClassSet, Type> blockCache = new Dictionary<ClassSet, Type>();
            // Only the executing assembly is scanned; fix plugins or blocks defined in other
            // assemblies never show up in either cache.
            foreach (Type type in Assembly.GetExecutingAssembly().GetTypes())
            {
                // A type that implements any fix interface goes into the fix list and is never
                // also checked as a block.
                if (typeof(IOnOpenFixPlugin).IsAssignableFrom(type) ||
                    typeof(IOnSaveFixPlugin).IsAssignableFrom(type) ||
                    typeof(IOnDownloadFixPlugin).IsAssignableFrom(type))
                {
                    fixCache.Add(type);
                }
                else if (type.IsSubclassOf(typeof(Block)))
                {
                    PrimitiveBlockAttribute att = type.GetCustomAttributes(typeof(PrimitiveBlockAttribute), false).FirstOrDefault() as PrimitiveBlockAttribute;
                    if (att != null)
                    {
                        // Two block types with the same class id overwrite each other; the one
                        // scanned last wins.
                        blockCache[att.ClassId] = type;
                    }
                }
            }

            // The static fields are set only after the scan completes, so a scan that throws
            // leaves them null and the next read tries again.
            _FixTypesCache = fixCache;
            _PrimitiveBlockTypes = blockCache;
        } 

        #endregion
    }
}
