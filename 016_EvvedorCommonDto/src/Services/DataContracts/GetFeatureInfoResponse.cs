/*
 * Feature-info response returning an enumerable of FeatureInfo, each with inherited license
 * parameters.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class GetFeatureInfoResponse
    {
        [DataMember]
        public IEnumerable<FeatureInfo> FeatureInfoCollection { get; set; }
    }
}
