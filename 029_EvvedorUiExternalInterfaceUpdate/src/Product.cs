/*
 * Holds one product's update status as JSON, with Newtonsoft.Json attributes mapping each
 * camelCase key to a property. It carries the base product's identity, scheduler failure details,
 * the last update time, an end-of-life flag, license notifications and the ProductUpdate entries
 * it offers.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace Evvedor.Ui.ExternalInterface.Updates.Models
{
    public class Product
    {
        [JsonProperty(PropertyName = "baseProductName")]
        public string BaseProductName { get; set; }
        [JsonProperty(PropertyName = "baseProductDisplayName")]
        public string BaseProductDisplayName { get; set; }
        [JsonProperty(PropertyName = "baseProductVersion")]
        public string BaseProductVersion { get; set; }
        /// <summary>
        /// This flag is typed as string, unlike the bool IsProductEOL, so callers must interpret
        /// its text themselves.
        /// </summary>
        [JsonProperty(PropertyName = "isSchedulerFailed")]
        public string IsSchedulerFailed { get; set; }
        [JsonProperty(PropertyName = "failureError")]
        public string FailureError { get; set; }
        [JsonProperty(PropertyName = "failureErrorCode")]
        public string FailureErrorCode { get; set; }
        /// <summary>
        /// Nullable, so a missing or null lastUpdateOn stays null instead of becoming 0.
        /// </summary>
        [JsonProperty(PropertyName = "lastUpdateOn")]
        public double? LastUpdateOn { get; set; }
        [JsonProperty(PropertyName = "availableUpdates")]
        public List<ProductUpdate> AvailableUpdates { get; set; }
        [JsonProperty(PropertyName = "isProductEOL")]
        public bool IsProductEOL { get; set; }
        /// <summary>
        /// The JSON key is "notifications" even though the property is named LicenseNotifications.
        /// </summary>
        [JsonProperty(PropertyName = "notifications")]
        public List<Notifications> LicenseNotifications { get; set; }
    }
}
