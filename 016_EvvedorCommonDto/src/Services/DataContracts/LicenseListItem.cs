/*
 * Flat license list row: it names the base product, product and feature with their versions, and
 * adds an activation id, expiry, grace status, license type and status on top of the inherited
 * license parameters. LicenseInformation derives from it without adding members.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class LicenseListItem : AdditionalLincenseParam
    {
        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public string BaseProductVersion { get; set; }

        [DataMember]
        public string BaseProductDisplayName { get; set; }

        [DataMember]
        public string ActivationId { get; set; }

        [DataMember]
        public string Expires { get; set; }

        /// <summary>
        /// GraceStatus is an int code, while Status and LicenseType are strings.
        /// </summary>
        [DataMember]
        public int GraceStatus { get; set; }

        [DataMember]
        public string LicenseType { get; set; }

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
        public string Status { get; set; }

        /// <summary>
        /// Referred flag, paired with the name of the referred base product.
        /// </summary>
        [DataMember]
        public bool ReferredLicense { get; set; }

        [DataMember]
        public string ReferredBaseProduct { get; set; }
    }

    [DataContract]
    public class LicenseInformation : LicenseListItem
    {
    }
}
