/*
 * Unregistration result reported as an integer status code.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class FeatureUnregisterResponse
    {
        [DataMember]
        public int FeatureUnregisterStatus { get; set; }
    }
}
