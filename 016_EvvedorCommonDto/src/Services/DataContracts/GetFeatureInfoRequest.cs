/*
 * Feature-info request that lists the features as an enumerable of Feature name and version pairs.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class GetFeatureInfoRequest
    {
        [DataMember]
        public IEnumerable<Feature> Features { get; set; }
    }
}
