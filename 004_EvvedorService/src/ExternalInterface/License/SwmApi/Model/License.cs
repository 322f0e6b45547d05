using Newtonsoft.Json;
using System.Text;
using System.Runtime.Serialization;
using System.Linq;
using Evvedor.Service.ExternalInterface.License.SwmApi.Model;

namespace Evvedor.Service.ExternalInterface.License.SwmApi.Model
{
    /// <summary>
    /// License
    /// </summary>
    [DataContract]
    public class License
    {
        /// <summary>
        /// Gets or Sets Type
        /// </summary>
        [DataMember(Name = "type", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "type")]
        [JsonRequired]
        public string Type { get; set; }

        /// <summary>
        /// Gets or Sets Activation
        /// </summary>
        [DataMember(Name = "activation", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "activation")]
        public string Activation { get; set; }

        /// <summary>
        /// Gets or Sets ActivationId
        /// </summary>
        [DataMember(Name = "aid", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "aid")]
        [JsonRequired]
        public string ActivationId { get; set; }

        /// <summary>
        /// Gets or Sets LicenseString
        /// </summary>
        [DataMember(Name = "licenseString", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "licenseString")]
        [JsonRequired]
        public string LicenseString { get; set; }

        /// <summary>
        /// Gets or Sets LicenseTime
        /// </summary>
        [DataMember(Name = "licenseTime", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "licenseTime")]
        public long LicenseTime { get; set; }

        /// <summary>
        /// Gets or Sets ProductDisplayName
        /// </summary>
        [DataMember(Name = "productDisplayName", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "productDisplayName")]
        public string ProductDisplayName { get; set; }

        /// <summary>
        /// Gets or Sets ProductVersion
        /// </summary>
        [DataMember(Name = "productVersion", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "productVersion")]
        public string ProductVersion { get; set; }

        /// <summary>
        /// Gets or Sets Sku
        /// </summary>
        [DataMember(Name = "sku", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "sku")]
        public string Sku { get; set; }

        /// <summary>
        /// Gets or Sets MachineTag
        /// </summary>
        [DataMember(Name = "machineTag", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "machineTag")]
        public string MachineTag { get; set; }

        /// <summary>
        /// Gets or Sets MachineTagTime
        /// </summary>
        [DataMember(Name = "machineTagTime", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "machineTagTime")]
        public string MachineTagTime { get; set; }

        /// <summary>
        /// Gets or Sets ProductKey
        /// </summary>
        [DataMember(Name = "productKey", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "productKey")]
        public string ProductKey { get; set; }

        /// <summary>
        /// Gets or Sets BaseProductName
        /// </summary>
        [DataMember(Name = "baseProductName", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "baseProductName")]
        public string BaseProductName { get; set; }

        /// <summary>
        /// Gets or Sets BaseProductDisplayName
        /// </summary>
        [DataMember(Name = "baseProductDisplayName", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "baseProductDisplayName")]
        public string BaseProductDisplayName { get; set; }

        /// <summary>
        /// Gets or Sets BaseProductVersion
        /// </summary>
        [DataMember(Name = "baseProductVersion", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "baseProductVersion")]
        public string BaseProductVersion { get; set; }

        /// <summary>
        /// Returns the string presentation of the object
        /// </summary>
        /// <returns>String presentation of the object</returns>
        public override string ToString()
        {
            // Builds readable text that mirrors the JSON property names. Missing optional values
            // print as empty quotes.
            StringBuilder sb = new StringBuilder();
            sb.Append(" \"license\" : {\n");
            // Type, ActivationId and LicenseString are [JsonRequired], so JSON reading fails
            // without them. A null here only if set in code, which appends nothing between the
            // quotes.
            sb.Append("  \"type\" : \"").Append(Type).Append("\",\n");
            sb.Append("  \"aid\": \"").Append(ActivationId).Append("\",\n");
            sb.Append("  \"licenseString\" : \"").Append(LicenseString).Append("\"\n");
            sb.Append("  \"productKey\" : \"").Append(ProductKey ?? string.Empty).Append("\"\n");
            // LicenseTime is a long, so it always prints a number, 0 when unset. The DataContract
            // serializer leaves a zero out of its output because of EmitDefaultValue = false.
            sb.Append("  \"licenseTime\" : \"").Append(LicenseTime).Append("\"\n");
            sb.Append("  \"productDisplayName\" : \"").Append(ProductDisplayName ?? string.Empty).Append("\"\n");
            sb.Append("  \"productVersion\" : \"").Append(ProductVersion ?? string.Empty).Append("\"\n");
            sb.Append("  \"sku\" : \"").Append(Sku ?? string.Empty).Append("\"\n");
            sb.Append("  \"machineTag\" : \"").Append(MachineTag ?? string.Empty).Append("\"\n");
            sb.Append("  \"machineTagTime\" : \"").Append(MachineTagTime ?? string.Empty).Append("\"\n");
            // Activation is printed last although it is declared second. Keep this order if
            // anything reads this text.
            sb.Append("  \"activation\" : \"").Append(Activation ?? string.Empty).Append("\",\n");
            // The padding before the closing brace is part of the printed layout.
            sb.Append("              }\n");
            return sb.ToString();
        }
    }
}
