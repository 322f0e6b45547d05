/*
 * Carries the current download link for one base product version, with its expiry time and file
 * size, mapped from JSON by Newtonsoft.Json.
 */
using Newtonsoft.Json;

namespace Evvedor.Ui.ExternalInterface.Updates.Models
{
    public class UpdateActiveUrl
    {
        [JsonProperty(PropertyName = "baseProductName")]
        public string BaseProductName { get; set; }
        [JsonProperty(PropertyName = "baseProductVersion")]
        public string BaseProductVersion { get; set; }
        [JsonProperty(PropertyName = "downloadUrl")]
        public string DownloadUrl { get; set; }
        [JsonProperty(PropertyName = "expirationTime")]
        public double ExpirationTime { get; set; }
        /// <summary>
        /// The JSON key downloadUrlFileSize differs from this property's name, which matches
        /// ProductUpdate.DownloadSize.
        /// </summary>
        [JsonProperty(PropertyName = "downloadUrlFileSize")]
        public long DownloadSize { get; set; }
    }
}
