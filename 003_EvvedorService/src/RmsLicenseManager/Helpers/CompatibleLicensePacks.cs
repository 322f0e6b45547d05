/*
 * Describes one compatible license pack for JSON, mapping each property to the lower-camel-case
 * key named in its attribute.
 */
using Newtonsoft.Json;

namespace Evvedor.Service.RmsLicenseManager.Helpers
{
    public class CompatibleLicensePacks
    {
        [JsonProperty(PropertyName = "type")]
        public string Type { get; set; }
        [JsonProperty(PropertyName = "name")]
        public string Name { get; set; }
        [JsonProperty(PropertyName = "version")]
        public string Version { get; set; }
        [JsonProperty(PropertyName = "description")]
        public string Description { get; set; }
        [JsonProperty(PropertyName = "maxAllowedQty")]
        public int MaxAllowedQty { get; set; }
        /// <summary>
        /// Nullable, unlike MaxAllowedQty, so a missing licensedQty stays null; the quantity sum in
        /// GetCompatibleFeatureInformation skips such nulls.
        /// </summary>
        [JsonProperty(PropertyName = "licensedQty")]
        public int? LicensedQuantity { get; set; }
    }
}
