/*
 * Describes one connection option for display: a name, a Guid string, a licensing portal address
 * and flags marking it current, standard or default.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ConnectionOption
    {
        [DataMember]
        public string DisplayName { get; set; }

        [DataMember]
        public string Guid { get; set; }

        [DataMember]
        public bool IsCurrent { get; set; }

        [DataMember]
        public bool IsStandard { get; set; }

        [DataMember]
        public string LicPortalUrl { get; set; }

        [DataMember]
        public bool IsDefault { get; set; }
    }
}
