/*
 * Holds the shared plumbing behind the license service operations. A per-session service object
 * resolves its RmsLib worker from the SimpleInjector composition root, and input checks turn
 * over-long or missing fields into API errors. Two in-process MemoryCache.Default tables, each a
 * Dictionary keyed by "Name Version" under a fixed string key, sit in front of the worker. The
 * store helpers add or overwrite entries and re-set the whole dictionary with a 60-minute absolute
 * expiry, while the read helpers look entries up without taking a lock. ResetCache drops either
 * both tables or one feature's entries from each, and LockObject is static, so every instance in
 * the process shares it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Caching;
using System.Text;
using Evvedor.Common.Dto.Common.Exceptions;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Logging;
using Evvedor.Service.Constants;
using Evvedor.Service.Constants.Properties;
using Evvedor.Service.LicenseService.Common;
using Evvedor.Service.RmsLicenseManager;
using Evvedor.Service.Root;

using SimpleInjector;

namespace Evvedor.Service.LicenseService.ServiceImplementations
{
    [GlobalErrorBehavior(typeof(GlobalErrorHandler))]
    [System.ServiceModel.ServiceBehavior(InstanceContextMode = System.ServiceModel.InstanceContextMode.PerSession)]
    public partial class LicenseManager : ServiceImplementationBase, Evvedor.Common.Dto.Services.ServiceContracts.ILicenseManager
    {
        #region Private Fields

        /// <summary>
        /// Worker that performs the actual licensing calls; it is assigned once in the constructor
        /// from the container and used by the operation methods of this partial class.
        /// </summary>
        private readonly RmsLib _licenseManager;

        /// <summary>
        /// Locking/synchronization object for thread-safe initializations and operations.
        /// </summary>
        private static readonly Object LockObject = new Object();

        #endregion Private Fields

        #region Public API

        /// <summary>
        /// Default constructor.
        /// </summary>
        public LicenseManager()
        {
            LogWriter.MethodLog("CLCLicenseManager", isStarting: true);

            // The field is an instance field, so it is null on entry for each new object; the
            // check, the static lock and the re-check inside it serialize container resolution
            // across concurrent sessions.
            if (_licenseManager == null)
            {
                lock (LockObject)
                {
                    if (_licenseManager != null)
                    {
                        return;
                    }

                    // Resolves RmsLib from the composition root's container; the lifetime of the
                    // returned object is set by that container's registration, not by this code.
                    SimpleInjector.Container container = CompositionRoot.GetContainer();
                    _licenseManager = container.GetInstance<RmsLib>();
                }
            }

            LogWriter.MethodLog("CLCLicenseManager", isStarting: false);
        }

	    #endregion Public API

        #region Private API

        /// <summary>
        /// IsProductKeyValid method validates product key.
        /// </summary>
        /// <param name="productKey">Product Key to be validated</param>
        /// <returns>True if product key is valid</returns>
        private static bool IsProductKeyValid(string productKey)
        {
            // Characters that make a key invalid; letters, digits and hyphens are not listed, so a
            // key of 32 hex digits in hyphen-separated groups (36 characters) passes both checks
            // below.
            var unallowedChars = new[]
            {
                ',', '.', '/', '!', '@', '#', '$', '%', '^', '&', '*', ';', '_', '(', ')', ':', '|', '[', ']', '\\', '\''
            };

            // Length is taken after trimming, while the character check below runs on the
            // untrimmed value; a null key would throw here, so callers test IsNullOrWhiteSpace
            // first.
            if (productKey.Trim().Length != 36)
            {
                return false;
            }

            // Intersect yields each listed character that occurs at least once in the key, so a
            // single '_' or '.' anywhere makes the key invalid.
            if (unallowedChars.Intersect(productKey.ToCharArray()).Any())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Confirm length of each variable used in Request
        /// </summary>
        /// <param name="paramName">Name of the input parameter</param>
        /// <param name="paramValue">Value of the input parameter</param>
        private void ValidateParamLength(string paramName, string paramValue, bool mandatory)
        {
            // Null, empty or whitespace-only values never reach the length table: a mandatory one
            // raises ApiParameterMissing with the parameter name, and an optional one is accepted
            // as is.
            if (string.IsNullOrWhiteSpace(paramValue))
            {
                if (mandatory)
                {
                    throw Error.ApiParameterMissing(paramName);
                }
                return;
            }

            int maxLength = 0;
            bool isTooLarge = false;

            // Picks the limit by exact, case-sensitive parameter name; a name not listed leaves
            // isTooLarge false, so no limit applies. Most cases compare the trimmed length, so "
            // abc  " counts as 3, and a 25-character FeatureName exceeds 24 and raises an error
            // that reports 24.
            switch (paramName)
            {
                case "FeatureName":
                    maxLength = 24;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                case "FeatureVersion":
                    maxLength = 11;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                case "BaseProductName":
                    maxLength = 40;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                case "BaseProductVersion":
                    maxLength = 30;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                case "ProductDisplayName":
                    maxLength = 40;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                case "featureLicense":
                    maxLength = 700;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                // NOTE: Connection String
                case "PermissionTicket":
                    maxLength = 15000;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                // Extra Validation
                case "ActivationId":
                    maxLength = 36;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                case "UserName":
                case "ProxyPortNo":
                case "ProxyHostUrl":
                    maxLength = 255;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
                // Password is the one case measured on the raw, untrimmed length.
                case "Password":
                    maxLength = 255;
                    isTooLarge = paramValue.Length > 500;
                    break;

                case "MachineTag":
                    maxLength = 300;
                    isTooLarge = paramValue.Trim().Length > maxLength;
                    break;
            }

            // Only an over-long value reaches RaiseError, which always throws, so a normal return
            // means the value passed.
            if (isTooLarge)
            {
                RaiseError(paramName, maxLength);
            }
        }

        /// <summary>
        /// Raise API exception
        /// </summary>
        /// <param name="paramName"></param>
        private static void RaiseError(string paramName, int allowedMaxLength)
        {
            // Throws ApiParameterInvalid whose message is formatted from the resource string with
            // the given parameter name and limit; this method never returns normally.
            throw Error.ApiParameterInvalid("FeatureVersion", string.Format(Resource.CLC_API_PARAMETER_LENGTH_INVALID, paramName, allowedMaxLength));
        }

        /// <summary>
        /// Read license status from cache
        /// </summary>
        /// <typeparam name="T">Type of the value to be returned</typeparam>
        /// <param name="feature">Feature name and version</param>
        /// <param name="cacheKey">Unique Identifier for the cache</param>
        /// <param name="isExist">Is available in cache or not</param>
        /// <returns>Cached value</returns>
        private static T ReadFromCache<T>(Feature feature, string cacheKey, out bool isExist)
        {
            isExist = false;
            // A null feature or empty key is treated as a miss: isExist stays false and default(T)
            // comes back, e.g. 0 for int.
            if (feature == null || string.IsNullOrEmpty(cacheKey))
            {
                return default(T);
            }

            // Get the access the MemoryObject in RAM
            ObjectCache cache = MemoryCache.Default;

            // Any exception while reading is swallowed and reported as a miss, so callers fall
            // back to asking the worker; a cached object of another dictionary type also gives
            // null from the 'as' cast and counts as a miss.
            try
            {
                // Access the LicenseStatus from RAM Memory
                var lcStatus = cache[cacheKey] as Dictionary<string, T>;

                // Read the status from the cache

                if (lcStatus == null || !lcStatus.ContainsKey($"{feature.Name} {feature.Version}"))
                {
                    return default(T);
                }

                // isExist is what separates a real cached value from default(T); for int, a cached
                // 0 and a miss both return 0.
                isExist = true;
                return lcStatus[$"{feature.Name} {feature.Version}"];
            }
            catch (Exception)
            {
                return default(T);
            }
        }

        /// <summary>
        /// Read license status from cache
        /// </summary>
        /// <typeparam name="T">Type of the value to be returned</typeparam>
        /// <param name="features">Feature names and versions</param>
        /// <param name="cacheKey">Unique Identifier for the cache</param>
        /// <param name="missingFeatures">Features not available in cache</param>
        /// <returns>Cached values</returns>
        private static IEnumerable<KeyValuePair<string, T>> ReadFromCache<T>(List<Feature> features, string cacheKey, out List<Feature> missingFeatures)
        {
            missingFeatures = null;
            // Null features or an empty key return null with missingFeatures left null, which
            // callers treat as a miss.
            if (features == null || string.IsNullOrEmpty(cacheKey))
            {
                return null;
            }

            // Get the access the MemoryObject in RAM
            ObjectCache cache = MemoryCache.Default;

            try
            {
                // Access the LicenseStatus from RAM Memory
                var lcStatus = cache[cacheKey] as Dictionary<string, T>;

                // Read the status from the cache
                if (lcStatus == null || lcStatus.Count == 0)
                {
                    // An absent or empty table also returns null and leaves missingFeatures null,
                    // so the caller cannot take the cached path.
                    return null;
                }

                // Lists requested features with no "Name Version" entry; e.g. a request for [A 1,
                // B 2] against a table holding only "A 1" yields missing [B 2].
                missingFeatures = features.Where(ftr => !lcStatus.Any(a => a.Key == $"{ftr.Name} {ftr.Version}")).ToList();
                // Returns a deferred query over the cached dictionary that yields entries in the
                // dictionary's order, not request order; a feature requested twice appears once.
                return lcStatus.Where(a => features.Any(ftr => a.Key == $"{ftr.Name} {ftr.Version}"));

            }
            catch (Exception)
            {
                return null;
            }
        }

        private static void StoreOnCache<T>(Feature feature, string cacheKey, T value)
        {
            // Entries are written only when name, version and key are all non-empty, so every
            // stored key has the "Name Version" form the readers build.
            if (feature == null || string.IsNullOrEmpty(feature.Name) || string.IsNullOrEmpty(feature.Version) || string.IsNullOrEmpty(cacheKey))
            {
                return;
            }

            // Get the access the MemoryObject in RAM
            ObjectCache cache = MemoryCache.Default;
            try
            {
                // Access the LicenseStatus from RAM Memory
                var lcStatus = cache[cacheKey] as Dictionary<string, T> ?? new Dictionary<string, T>();

                // Read the status from the cache
                string enLicenseName = $"{feature.Name} {feature.Version}";
                // Adds a new feature or overwrites an existing one, so the latest status wins; the
                // dictionary read from the cache is changed in place before it is set again.
                if (!lcStatus.ContainsKey(enLicenseName))
                {
                    lcStatus.Add(enLicenseName, value);
                }
                else
                {
                    lcStatus[enLicenseName] = value;
                }

                // The 60-minute absolute expiry is recomputed on every store and applies to the
                // whole table, so any write extends the life of all its entries.
                var cacheItemPolicy = new CacheItemPolicy
                {
                    AbsoluteExpiration = DateTimeOffset.Now.AddMinutes(60)
                };

                // Set replaces whatever is stored under the key; errors here are swallowed, so a
                // failed cache write never fails the request that triggered it.
                cache.Set(cacheKey, lcStatus, cacheItemPolicy);
            }
            catch (Exception)
            {
            }
        }

        private static void StoreFeatureInfoOnCache(IEnumerable<FeatureInfo> featureInfos, string cacheKey)
        {
            if (featureInfos == null || string.IsNullOrEmpty(cacheKey))
            {
                return;
            }

            // Get the access the MemoryObject in RAM
            ObjectCache cache = MemoryCache.Default;
            try
            {
                // Check whether featureInfos are valid
                var features = featureInfos.ToList();
                // One entry with an empty name or version rejects the whole batch, and nothing at
                // all is cached for it.
                if (features.Any(f => string.IsNullOrEmpty(f.FeatureName) || string.IsNullOrEmpty(f.FeatureVersion)))
                {
                    return;
                }

                // Access the FeatureInfo from RAM Memory
                var lcStatus = cache[cacheKey] as Dictionary<string, FeatureInfo> ?? new Dictionary<string, FeatureInfo>();

                // Read the status from the cache
                var featureName = new StringBuilder();
                // Each entry is keyed as FeatureName, one space, FeatureVersion to match the read
                // helper; the builder is cleared after each entry so keys do not run together.
                foreach (var featureInfo in features)
                {
                    featureName.Append(featureInfo.FeatureName).Append(" ").Append(featureInfo.FeatureVersion);
                    if (!lcStatus.ContainsKey(featureName.ToString()))
                    {
                        lcStatus.Add(featureName.ToString(), featureInfo);
                    }
                    else
                    {
                        lcStatus[featureName.ToString()] = featureInfo;
                    }

                    featureName.Clear();
                }

                var cacheItemPolicy = new CacheItemPolicy
                {
                    AbsoluteExpiration = DateTimeOffset.Now.AddMinutes(60)
                };

                cache.Set(cacheKey, lcStatus, cacheItemPolicy);
            }
            catch (Exception)
            {
            }
        }

        private static void ResetCache(string featureName, string featureVersion)
        {
            // Works on the same two keys IsLicensed (int statuses) and GetFeatureInfo (FeatureInfo
            // entries) use. With either argument empty both tables are removed outright; otherwise
            // only that feature's "Name Version" entry is deleted from each table in place,
            // leaving other features and the expiry untouched.
            ObjectCache cache = MemoryCache.Default;
            try
            {
                // WORKAROUND: UnregisterFeatureRoute re-register itself after the feature is unregistered (querying availablefeature and re-register the 'unregistered' feature)
                if (string.IsNullOrEmpty(featureName) || string.IsNullOrEmpty(featureVersion))
                {
                    cache.Remove("{B2E7B396-8D6F-40D0-87A4-880387EC1709}");
                    cache.Remove("{4E3F1AD3-771C-4255-B8C7-41218D2B9487}");
                }
                else
                {
                    // The '?? new' fallback means a missing table yields a throwaway empty
                    // dictionary, so nothing is removed and nothing is stored back.
                    var featureInfos = cache["{4E3F1AD3-771C-4255-B8C7-41218D2B9487}"] as Dictionary<string, FeatureInfo> ?? new Dictionary<string, FeatureInfo>();
                    var featureName2 = $"{featureName} {featureVersion}";
                    if (featureInfos.Count > 0 && featureInfos.ContainsKey(featureName2))
                    {
                        featureInfos.Remove(featureName2);
                    }

                    var lcStatus = cache["{B2E7B396-8D6F-40D0-87A4-880387EC1709}"] as Dictionary<string, int> ?? new Dictionary<string, int>();
                    if (lcStatus.Count > 0 && lcStatus.ContainsKey(featureName2))
                    {
                        lcStatus.Remove(featureName2);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        private void LogStatus(int licenseStatus, string featureName, string featureVersion)
        {
            // Only status 1 is labeled LICENSED; every other value is labeled NOT LICENSED, and
            // the raw number is logged alongside the label.
            var statusString = licenseStatus == 1
                ? "(LICENSED)"
                : "(NOT LICENSED)";

            LogWriter.Info("CLCLicenseManager.IsLicensed", $"IsLicensed requested for {featureName} {featureVersion}. Result: {licenseStatus} {statusString}");
        }

        #endregion Private API
    }
}
