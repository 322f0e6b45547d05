/*
 * A feature name and version pair, and a fuller feature record; members marked IsRequired must be
 * present in incoming data, or deserialization fails.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class Feature
    {
        [DataMember(IsRequired = true)]
        public string Name { get; set; }

        [DataMember(IsRequired = true)]
        public string Version { get; set; }
    }

    public class FeatureDetails
    {
        [DataMember(IsRequired = true)]
        public string Name { get; set; }

        [DataMember(IsRequired = true)]
        public string Version { get; set; }

        [DataMember(IsRequired = true)]
        public string Description { get; set; }

        /// <summary>
        /// Nullable, so a missing quantity stays null instead of reading as zero.
        /// </summary>
        [DataMember(IsRequired = false)]
        public int? LicensedQuantity { get; set; }
    }
}
