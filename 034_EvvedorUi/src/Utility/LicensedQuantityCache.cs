namespace Evvedor.Ui.Utility
{
    using System.Collections.Generic;

    /// <summary>
    /// Maintains the licensed qunatity for related to feature version.
    /// </summary>
    internal sealed class LicensedQuantityCache : ILicensedQuantityCache
    {
        /// <summary>
        /// This single static lock guards both creation of the singleton and access to the
        /// dictionary.
        /// </summary>
        private static readonly object lockObject = new object();
        private static LicensedQuantityCache instance;
        private IDictionary<string, StackableQuantity> quantityCache;

        /// <summary>
        /// Private, so instances come only from GetInstance.
        /// </summary>
        private LicensedQuantityCache()
        {
            this.quantityCache = new Dictionary<string, StackableQuantity>();
        }

        /// <summary>
        /// Gets the current instance of this class.
        /// </summary>
        /// <returns>An instance of this class.</returns>
        public static LicensedQuantityCache GetInstance()
        {
            // The first check avoids taking the lock once the instance exists. The second check
            // stops two threads that both passed the first check from creating two instances.
            if (instance == null)
            {
                lock (lockObject)
                {
                    if (instance == null)
                    {
                        instance = new LicensedQuantityCache();
                    }
                }
            }

            return instance;
        }

        /// <summary>
        /// Determines whether doesthe key exists
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>A boolean value.</returns>
        public bool KeyExistInCache(string key)
        {
            return this.quantityCache.ContainsKey(key);
        }

        /// <summary>
        /// Updates the licensed quantity cache.
        /// </summary>
        /// <param name="featureNameVersionKey">Feature+Versionkey</param>
        /// <param name="licensedQuantity">Liecensed quality</param>
        /// <param name="maxCount">Max allowed license quantity</param>
        public void UpdateLicensedQuantityCache(string featureNameVersionKey, int licensedQuantity, int maxCount)
        {
            lock (lockObject)
            {
                var newObj = new StackableQuantity(licensedQuantity, maxCount);

                // An existing key is replaced, not merged, so the last update for a feature
                // version wins.
                if (this.KeyExistInCache(featureNameVersionKey))
                {
                    this.quantityCache[featureNameVersionKey] = newObj;
                    return;
                }

                this.quantityCache.Add(featureNameVersionKey, newObj);
            }
        }

        /// <summary>
        /// Gets the stackable quantity
        /// </summary>
        /// <param name="key">Feature+Version Key</param>
        /// <returns>A StackableQuantity instance</returns>
        public StackableQuantity GetValue(string key)
        {
            StackableQuantity stackableQuantity;

            lock (lockObject)
            {
                // A missing key leaves stackableQuantity null, so callers get null rather than an
                // exception.
                this.quantityCache.TryGetValue(key, out stackableQuantity);
            }

            return stackableQuantity;
        }

        /// <summary>
        /// Gets all cache values.
        /// </summary>
        /// <returns>All cache Values.</returns>
        public IDictionary<string, StackableQuantity> GetLicensedQuantityCache()
        {
            lock (lockObject)
            {
                // Returns a copy so callers can iterate without holding the lock. The
                // StackableQuantity objects themselves are shared, but they cannot be changed from
                // outside.
                return new Dictionary<string, StackableQuantity>(this.quantityCache);
            }
        }
    }
}
