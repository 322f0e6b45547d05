/*
 * Plain record of one license held for a feature: activation source, SKU, order and requestor
 * identifiers, and base product details, with its state typed by the LicenseStatus enum. No logic
 * runs here; values are set and read by other code.
 */
using Evvedor.Service.Constants.Enum;

namespace Evvedor.Service.LicenseStore.Impl
{
    public class FeatureLicenses
    {
        /// <summary>
        /// Activation, deactivation and expiry moments are held as doubles, unlike LicenseTime,
        /// which is kept as a string.
        /// </summary>
        public double ActivatedOn { get; set; }
        public string ActivationId { get; set; }
        public string ActivationSource { get; set; }
        public double DeactivatedOn { get; set; }
        public double ExpiredOn { get; set; }
        public string FeatureId { get; set; }
        public string License { get; set; }
        public LicenseStatus LicenseStatus { get; set; }
        public string LicenseTime { get; set; }
        public string Sku { get; set; }
        public string ProductKeyPartial { get; set; }
        public string AomsOrderNumber { get; set; }
        public string RequestorId { get; set; }
        public string EnvironmentId { get; set; }
        public string LicensingMethod { get; set; }
        public string BaseProductName { get; set; }
        public string BaseProductVersion { get; set; }
        public string BaseProductDisplayName { get; set; }
    }
}
