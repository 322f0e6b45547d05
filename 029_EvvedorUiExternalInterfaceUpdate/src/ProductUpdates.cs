/*
 * Defines the JSON shapes for updates offered to a product. ProductUpdate describes one
 * downloadable update: its links, times, size, flags and the features it contains, each listed as
 * a FeatureNameVersion. ProductUpdateResponse groups a base product with its updates. It has no
 * JsonProperty attributes, so Newtonsoft.Json uses the property names as keys, and reading matches
 * them case-insensitively.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace Evvedor.Ui.ExternalInterface.Updates.Models
{
    public class ProductUpdate
    {
        [JsonProperty(PropertyName = "downloadUrl")]
        public string DownloadUrl { get; set; }
        [JsonProperty(PropertyName = "isLicenseRequired")]
        public bool IsLicenseRequired { get; set; }
        [JsonProperty(PropertyName = "marketingUrl")]
        public string MarketingUrl { get; set; }
        /// <summary>
        /// PublishDate and ExpirationTime are non-nullable doubles, so a missing key leaves 0
        /// rather than null, unlike Product.LastUpdateOn.
        /// </summary>
        [JsonProperty(PropertyName = "publishDate")]
        public double PublishDate { get; set; }
        [JsonProperty(PropertyName = "releaseNoteUrl")]
        public string ReleaseNoteUrl { get; set; }
        [JsonProperty(PropertyName = "updateVersion")]
        public string UpdateVersion { get; set; }
        [JsonProperty(PropertyName = "expirationTime")]
        public double ExpirationTime { get; set; }
        [JsonProperty(PropertyName = "downloadSize")]
        public long DownloadSize { get; set; }
        [JsonProperty(PropertyName = "featureNameVersions")]
        public List<FeatureNameVersion> FeatureNameVersions { get; set; }
        /// <summary>
        /// This uses the same key as Product's isProductEOL, so end-of-life can be flagged per
        /// update as well as per product.
        /// </summary>
        [JsonProperty(PropertyName = "isProductEOL")]
        public bool IsProductEOL { get; set; }
        [JsonProperty(PropertyName = "isProductInstalled")]
        public bool IsProductInstalled { get; set; }
    }

    public class FeatureNameVersion
    {
        [JsonProperty(PropertyName = "featureName")]
        public string FeatureName { get; set; }
        [JsonProperty(PropertyName = "featureVersion")]
        public string FeatureVersion { get; set; }
        [JsonProperty(PropertyName = "featureDescription")]
        public string FeatureDescription { get; set; }
    }

    public class ProductUpdateResponse
    {
        public string baseProductName { get; set; }
        public string baseProductVersion { get; set; }
        /// <summary>
        /// Only this property starts in upper case, so serializing writes BaseProductDisplayName
        /// while its siblings are written in lower camelCase.
        /// </summary>
        public string BaseProductDisplayName { get; set; }
        public List<ProductUpdate> availableUpdates { get; set; }
    }
}
