using System.Collections.Generic;
using System.Text;
using Newtonsoft.Json;
using System.Runtime.Serialization;
using System.Linq;
using Evvedor.Service.NextGen.ExternalInterface.License.SwmApi.Model;

namespace Evvedor.Service.ExternalInterface.License.SwmApi.Model
{
    /// <summary>
    /// Licenses
    /// </summary>
    [DataContract]
    public class Licenses
    {
        /// <summary>
        /// Gets or Sets License
        /// </summary>
        [DataMember(Name = "license", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "license")]
        [JsonRequired]
        public License License { get; set; }

        /// <summary>
        /// Returns the string presentation of the object
        /// </summary>
        /// <returns>String presentation of the object</returns>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            // Appending a null License adds nothing, so the result is then an empty string.
            // AllFeatures is never included in this text.
            sb.Append(License);
            return sb.ToString();
        }

        /// <summary>
        /// Optional; with EmitDefaultValue = false a null list is left out by the DataContract
        /// serializer rather than written as null.
        /// </summary>
        [DataMember(Name = "allFeatures", EmitDefaultValue = false)]
        [JsonProperty(PropertyName = "allFeatures")]
        public List<FeatureDetails> AllFeatures { get; set; }

        /// <summary>
        /// Get the JSON string presentation of the object
        /// </summary>
        /// <returns>JSON string presentation of the object</returns>
        public string ToJson()
        {
            // Unlike ToString, this includes AllFeatures. Newtonsoft enforces [JsonRequired] on
            // output too, so a null License or required License string throws here.
            return JsonConvert.SerializeObject(this, Formatting.Indented);
        }
    }
}
