/*
 * One license history entry: the base product, product and feature identities with the feature
 * description, the license type, and an action with its time, all kept as strings.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class LicenseHistory
    {
        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public string BaseProductVersion { get; set; }

        [DataMember]
        public string BaseProductDisplayName { get; set; }

        [DataMember]
        public string ProductName { get; set; }

        [DataMember]
        public string ProductVersion { get; set; }

        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public string FeatureDescription { get; set; }

        [DataMember]
        public string LicenseType { get; set; }

        [DataMember]
        public string Action { get; set; }

        /// <summary>
        /// Kept as a string, so it sorts as text, not by time, unless it is parsed.
        /// </summary>
        [DataMember]
        public string ActionDateTime { get; set; }
    }
}
