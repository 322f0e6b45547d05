/*
 * Static helpers that filter and project license data for display. Feature records (Features) and
 * license records (LicenseInformation) are split by stackability, grace status, license history
 * and pack type. They are matched on feature name plus version to build LicenseListItem rows.
 * GetGraceLicenses combines unused grace features with used ones joined to grace-type license
 * records. Compatible-pack data is parsed from a vendor-info JSON entry, and its description is
 * decoded from Base64; both parsers fall back silently on bad input. No state is shared, and
 * several filters are lazy LINQ queries that run only when enumerated.
 */
using Newtonsoft.Json;

using Evvedor.Service.Constants.Enum;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;

namespace Evvedor.Service.RmsLicenseManager.Helpers
{
    public static class LicenseHelper
    {
        /// <summary>
        /// Returns null when the compatiblePacks key is missing, its value is empty, the JSON does
        /// not parse, or the dictionary itself is null, because the resulting exception is
        /// swallowed. Callers therefore treat null as "no compatible packs".
        /// </summary>
        public static CompatibleLicensePacks GetCompatiblePacks(this Dictionary<string, string> vendorInfo)
        {
            CompatibleLicensePacks result = null;
            try
            {
                if (vendorInfo.TryGetValue(VendorInfoAttributes.compatiblePacks.ToString(), out string vendorInfoValue) && !string.IsNullOrEmpty(vendorInfoValue))
                {
                    result = JsonConvert.DeserializeObject<CompatibleLicensePacks>(vendorInfoValue);
                }
            }
            catch (Exception)
            {
                // added try catch to handle backward compatibility and omit vendor info error in license.
            }

            return result;
        }

        /// <summary>
        /// Stackability of a feature comes only from its IsStackableLicense flag.
        /// </summary>
        public static IEnumerable<Features> GetStackableFeatures(this IEnumerable<Features> features) => features.Where(feature => feature.IsStackableLicense);

        /// <summary>
        /// A license counts as stackable only when CompatiblePacks is non-null, so this and
        /// GetNonStackableLicenses split any input into two disjoint parts.
        /// </summary>
        public static IEnumerable<LicenseInformation> GetStackableLicenses(this IEnumerable<LicenseInformation> licenseInformation) => licenseInformation.Where(licenses => (licenses.CompatiblePacks != null));

        public static IEnumerable<Features> GetNonStackableFeatures(this IEnumerable<Features> features) => features.Where(feature => !feature.IsStackableLicense);

        public static IEnumerable<LicenseInformation> GetNonStackableLicenses(this IEnumerable<LicenseInformation> licenseInformation) => licenseInformation.Where(licenses => (licenses.CompatiblePacks == null));

        /// <summary>
        /// Grace rows come in a fixed order. First is one NotLicensed row per feature with
        /// GraceStatus 1. Then comes one row per matching grace-type license for each feature with
        /// GraceStatus 2.
        /// </summary>
        public static List<LicenseListItem> GetGraceLicenses(IEnumerable<Features> features, IEnumerable<LicenseInformation> licenseInformation)
        {
            var graceLicenses = new List<LicenseListItem>();
            var graceFeatures = GetGraceFeatures(features);
            var graceRmsLicenses = GetGraceRmsLicenses(licenseInformation);
            var availableGraceLicenses = GetAvailableGraceLicenses(graceFeatures);
            graceLicenses.AddRange(availableGraceLicenses);
            // A status-2 feature whose only matching license is not of grace type produces no row,
            // since the join uses graceRmsLicenses rather than all licenses.
            var usedGraceLicenses = GetUsedGraceLicenses(graceFeatures, graceRmsLicenses);
            graceLicenses.AddRange(usedGraceLicenses);
            return graceLicenses;
        }

        /// <summary>
        /// GraceStatus 1 means grace is available and 2 means grace is in use; 0 is picked up by
        /// GetNotAvailableGraceFeatures, and any other value falls in neither set.
        /// </summary>
        public static IEnumerable<Features> GetGraceFeatures(IEnumerable<Features> features) => features.Where(feature => feature.GraceStatus == 1 || feature.GraceStatus == 2);

        /// <summary>
        /// Materialized with ToList so the case-insensitive "grace" test runs once, even though the
        /// result is enumerated once per status-2 feature.
        /// </summary>
        public static IEnumerable<LicenseInformation> GetGraceRmsLicenses(IEnumerable<LicenseInformation> licenseInformation) => licenseInformation.Where(licenses => licenses.LicenseModelType.Equals("grace", StringComparison.InvariantCultureIgnoreCase)).ToList();

        public static IEnumerable<Features> GetNotAvailableGraceFeatures(IEnumerable<Features> features) => features.Where(feature => feature.GraceStatus == 0);

        public static IEnumerable<LicenseInformation> GetNotAvailableGraceRmsLicenses(IEnumerable<LicenseInformation> licenseInformation) => licenseInformation.Where(licenses => !licenses.LicenseModelType.Equals("grace", StringComparison.InvariantCultureIgnoreCase)).ToList();


        /// <summary>
        /// Available grace features have no license record, so each becomes a placeholder row from
        /// the single-argument CreateLicenseListItem.
        /// </summary>
        public static IEnumerable<LicenseListItem> GetAvailableGraceLicenses(IEnumerable<Features> features) => features.Where(feature => feature.GraceStatus == 1).Select(feature => CreateLicenseListItem(feature));

        /// <summary>
        /// The SelectMany with DefaultIfEmpty is a left join, but the following null filter drops
        /// unmatched features, so the net effect is an inner join. A feature matching two license
        /// records yields two rows. Names are compared with ordinal, case-sensitive Equals.
        /// </summary>
        public static IEnumerable<LicenseListItem> GetUsedGraceLicenses(IEnumerable<Features> features, IEnumerable<LicenseInformation> licenseInformation) => features.Where(feature => feature.GraceStatus == 2)
               .SelectMany(activatedFeature => licenseInformation.Where(f => f.FeatureName.Equals(activatedFeature.Name) && f.FeatureVersion == activatedFeature.Version).DefaultIfEmpty(), (activatedFeature, rmsFeature) => new { activatedFeature, rmsFeature })
                .Where(e => e.rmsFeature != null)
                    .Select(e => CreateLicenseListItem(e.activatedFeature, e.rmsFeature));

        /// <summary>
        /// Placeholder row for a feature with no license: type, expiry and activation id are empty,
        /// status is NotLicensed, and LicensedQuantity is left unset. BaseProductVersion falls back
        /// to ProductVersion when BaseProductName is empty.
        /// </summary>
        public static LicenseListItem CreateLicenseListItem(Features feature)
        {
            return new LicenseListItem
            {
                BaseProductName = feature.BaseProductName,
                BaseProductDisplayName = feature.BaseProductDisplayName,
                BaseProductVersion = string.IsNullOrEmpty(feature.BaseProductName) ? feature.ProductVersion : feature.BaseProductVersion,
                FeatureName = feature.Name,
                FeatureVersion = feature.Version,
                ProductName = feature.ProductName,
                ProductVersion = feature.ProductVersion,
                LicenseType = string.Empty,
                Expires = string.Empty,
                Status = LicenseStatus.NotLicensed.ToString(),
                ActivationId = string.Empty,
                GraceStatus = feature.GraceStatus,
                FeatureDescription = feature.FeatureDescription,
                MaxCount = feature.MaxCount,
                IsStackableLicense = feature.IsStackableLicense,
                ConnectedCount = feature.ConnectedCount
            };
        }

        /// <summary>
        /// Feature name and version come from the license record, while product and count fields
        /// come from the feature.
        /// </summary>
        public static LicenseListItem CreateLicenseListItem(Features feature, LicenseInformation licenseInformation)
        {
            // Status is "Invalid" when time tampering is flagged. Otherwise it is "Licensed" when
            // ExpiresString is exactly "Never" or ExpirationDate is now or later in UTC, and
            // "Expired" otherwise. For example, an expiry one day in the past with any other
            // ExpiresString gives "Expired".
            var licenseListItem = new LicenseListItem
            {
                BaseProductVersion = string.IsNullOrEmpty(feature.BaseProductName) ? feature.ProductVersion : feature.BaseProductVersion,
                BaseProductName = feature.BaseProductName,
                BaseProductDisplayName = feature.BaseProductDisplayName,
                FeatureName = licenseInformation.FeatureName,
                FeatureVersion = licenseInformation.FeatureVersion,
                ProductName = feature.ProductName,
                ProductVersion = feature.ProductVersion,
                LicenseType = licenseInformation.LicenseModelType,
                Expires = licenseInformation.ExpiresString,
                Status = licenseInformation.IsFeatureTimeTampered ? "Invalid" : ((licenseInformation.ExpiresString == "Never" || licenseInformation.ExpirationDate >= DateTime.UtcNow) ? "Licensed" : "Expired"),
                ActivationId = licenseInformation.Aid,
                GraceStatus = feature.GraceStatus,
                FeatureDescription = GetDescription(feature.FeatureDescription, licenseInformation.CompatiblePacks),
                CompatiblePackType = licenseInformation.CompatiblePacks?.Type,
                MaxCount = feature.MaxCount,
                IsStackableLicense = feature.IsStackableLicense,
                ConnectedCount = feature.ConnectedCount
            };

            // Only licensed rows get a quantity; Expired and Invalid rows keep the default value.
            if (licenseListItem.Status == "Licensed")
            {
                licenseListItem.LicensedQuantity = GetLicensedQuantity(licenseInformation.CompatiblePacks);
            }

            return licenseListItem; 
        }

        /// <summary>
        /// Because this is an extension method it can be called on a null pack, which yields 1, so
        /// a license without packs counts as a single unit.
        /// </summary>
        public static int? GetLicensedQuantity(this CompatibleLicensePacks compatiblePacks)
        {
            return compatiblePacks != null ? compatiblePacks.LicensedQuantity : 1;
        }

        /// <summary>
        /// Prefers the pack description, decoded from Base64 as UTF-8. It falls back to
        /// featureDescription when the pack is null, its description is empty, the text is not
        /// valid Base64, or it decodes to an empty string.
        /// </summary>
        public static string GetDescription(string featureDescription, CompatibleLicensePacks compatiblePacks)
        {
            string result = compatiblePacks?.Description;
            if (!string.IsNullOrEmpty(result))
            {
                try
                {
                    byte[] data = Convert.FromBase64String(compatiblePacks.Description);
                    result = System.Text.Encoding.UTF8.GetString(data);
                    if (!string.IsNullOrEmpty(result))
                    {
                        return result;
                    }
                }
                catch (Exception)
                {
                    // added try catch to handle backward compatibility and omit description error in license.
                }
            }

            return featureDescription;
        }

        /// <summary>
        /// Together with DoesNotHaveLicenseHistory, partitions features by their IsLicenseHistory
        /// flag.
        /// </summary>
        public static IEnumerable<Features> HaveLicenseHistory(this IEnumerable<Features> features) => features.Where(feature => feature.IsLicenseHistory);

        public static IEnumerable<Features> DoesNotHaveLicenseHistory(this IEnumerable<Features> features) => features.Where(feature => !feature.IsLicenseHistory);

        /// <summary>
        /// DefaultIfEmpty makes the result a single null element when nothing matches, so callers
        /// always get at least one item and must check it for null.
        /// </summary>
        public static IEnumerable<LicenseInformation> HasFeatureNameAndVersion(this IEnumerable<LicenseInformation> licenseInformation, string name, string version) => licenseInformation.Where(f => f.FeatureName.Equals(name) && f.FeatureVersion == version).DefaultIfEmpty();

        /// <summary>
        /// Uses the same name-and-version match as HasFeatureNameAndVersion but answers only
        /// whether any record exists.
        /// </summary>
        public static bool IsFeatureNameAndVersionExisting(this IEnumerable<LicenseInformation> licenseInformation, string name, string version) => licenseInformation.Any(f => f.FeatureName.Equals(name) && f.FeatureVersion == version);

        /// <summary>
        /// Keeps rows with no pack type or a type other than acceptablePack, compared
        /// case-insensitively, and returns a materialized list.
        /// </summary>
        public static List<LicenseListItem> ExcludeAcceptablePack(this IEnumerable<LicenseListItem> licenses) => licenses.Where(x => string.IsNullOrEmpty(x.CompatiblePackType) || !(x.CompatiblePackType.Equals("acceptablePack", StringComparison.InvariantCultureIgnoreCase))).ToList();

        /// <summary>
        /// Same rule for license records; a null CompatiblePacks counts as having no type and is
        /// kept.
        /// </summary>
        public static List<LicenseInformation> ExcludeAcceptablePack(this IEnumerable<LicenseInformation> licenses) => licenses.Where(x => string.IsNullOrEmpty(x.CompatiblePacks?.Type) || !(x.CompatiblePacks.Type.Equals("acceptablePack", StringComparison.InvariantCultureIgnoreCase))).ToList();

        /// <summary>
        /// Hides features covered only by acceptablePack licenses unless they are installed. A
        /// feature is kept when it has no acceptable-only license, or when its InstalledOn is not
        /// blank. An installed feature with two acceptable-only licenses is yielded once per
        /// license.
        /// </summary>
        public static IEnumerable<Features> ExcludeAcceptablePack(this IEnumerable<Features> features, IEnumerable<LicenseInformation> licenses)
        {
            var nonAcceptablePack = ExcludeAcceptablePack(licenses);
            // An acceptablePack license is ignored when any other license type exists for the same
            // name and version, so an ordinary license keeps the feature visible.
            var acceptablePack = licenses.Where(x => !(string.IsNullOrEmpty(x.CompatiblePacks?.Type)) && x.CompatiblePacks.Type.Equals("acceptablePack", StringComparison.InvariantCultureIgnoreCase) && !nonAcceptablePack.Any(n => n.FeatureName == x.FeatureName && n.FeatureVersion == x.FeatureVersion)).ToList();

            // Tuple keys compare by value, so the group join matches on name and version together.
            var availableLicenses = features.GroupJoin(acceptablePack,
                                  f => new System.Tuple<string, string>(f.Name, f.Version),
                                  l => new System.Tuple<string, string>(l.FeatureName, l.FeatureVersion),
                                  (f, ftrlcs) => new
                                  {
                                      f,
                                      ftrlcs
                                  })
                              .SelectMany(e => e.ftrlcs.DefaultIfEmpty(), (e, fl) => new
                              {
                                  e,
                                  fl
                              }).Where(e => e.fl == null || !string.IsNullOrWhiteSpace(e.e.f.InstalledOn))
                              .Select(e => e.e.f);

            return availableLicenses;
        }

        /// <summary>
        /// Searches only grace features (status 1 or 2) and returns the first match's MaxCount, or
        /// 0 when none matches.
        /// </summary>
        public static int GetGraceFeatureMaxCount(IEnumerable<Features> features, Feature requestFeature) => GetGraceFeatures(features).Where(f => f.Name.Equals(requestFeature.Name) && f.Version.Equals(requestFeature.Version)).Select(f => f.MaxCount).FirstOrDefault();

        /// <summary>
        /// Searches only stackable features and returns 0 when none matches name and version.
        /// </summary>
        public static int GetFeatureMaxCount(IEnumerable<Features> features, Feature requestFeature) => GetStackableFeatures(features).Where(f => f.Name.Equals(requestFeature.Name) && f.Version.Equals(requestFeature.Version)).Select(f => f.MaxCount).FirstOrDefault();

        /// <summary>
        /// Returns the ConnectedCount of the first stackable feature matching name and version, or
        /// 0 when none matches.
        /// </summary>
        public static int GetFeatureConnectedCount(IEnumerable<Features> features, Feature requestFeature)
        {
            var stackableFeatures = GetStackableFeatures(features);
            if (stackableFeatures != null)
            {
                return stackableFeatures.Where(f => f.Name.Equals(requestFeature.Name) && f.Version.Equals(requestFeature.Version)).Select(f => f.ConnectedCount).FirstOrDefault();
            }
            return 0;
        }
        /// <summary>
        /// Searches all features, not just stackable ones, and returns false when nothing matches,
        /// because FirstOrDefault on bool defaults to false.
        /// </summary>
        public static bool IsFeatureStackable(IEnumerable<Features> features, Feature requestFeature) => features.Where(f => f.Name.Equals(requestFeature.Name) && f.Version.Equals(requestFeature.Version)).Select(f => f.IsStackableLicense).FirstOrDefault();
    }
}
