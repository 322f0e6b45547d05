using System.Collections.Generic;

namespace Evvedor.Ui.Utility
{
    /// <summary>
    /// Caches and stores the licensed quantity per license name.
    /// </summary>
    internal interface ILicensedQuantityCache
    {
        /// <summary>
        /// Determines if the key exist in the cache.
        /// </summary>
        /// <param name="key">License name to be searched.</param>
        /// <returns>Returns true if the license name is cached, otherwise false.</returns>
        bool KeyExistInCache(string key);

        /// <summary>
        /// Updates the cache based on the requested license name.
        /// </summary>
        /// <param name="key">License name to be saved in cache.</param>
        /// <param name="licensedQuantity">Licensed quantity to save in cache.</param>
        /// <param name="maxCount">Maximum count of license quantity.</param>
        void UpdateLicensedQuantityCache(string key, int licensedQuantity, int maxCount);

        /// <summary>
        /// Retrieves the cached licensed quantity and max count.
        /// </summary>
        /// <param name="key">License name to be searched</param>
        /// <returns>A class that holds the licensed quantity and the max count.</returns>
        StackableQuantity GetValue(string key);

        /// <summary>
        /// Retrieves the cached license and its corresponding licensed quantity and max count.
        /// </summary>
        /// <returns>A collection of the license name and its corresponding licensed quantity and max count.</returns>
        IDictionary<string, StackableQuantity> GetLicensedQuantityCache();
    }
}
