/*
 * Connection-option request carrying a single IsCurrent flag.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class GetConnectionOptionRequest
    {
        [DataMember]
        public bool IsCurrent { get; set; }
    }
}
