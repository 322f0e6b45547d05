/*
 * Holds one feature's name, version, description and optional licensed quantity, as carried in the
 * allFeatures list of a Licenses object.
 */
using System.Runtime.Serialization;

namespace Evvedor.Service.NextGen.ExternalInterface.License.SwmApi.Model
{
    public class FeatureDetails
    {
        [DataMember(IsRequired = true)]
        public string Name { get; set; }

        [DataMember(IsRequired = true)]
        public string Version { get; set; }

        [DataMember(IsRequired = true)]
        public string Description { get; set; }

        /// <summary>
        /// Nullable, so a feature with no quantity given stays null instead of reading as zero.
        /// </summary>
        [DataMember(IsRequired = false)]
        public int? LicensedQuantity { get; set; }
    }
}
