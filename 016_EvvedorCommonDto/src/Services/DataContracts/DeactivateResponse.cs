/*
 * Deactivation result reported as an integer status code.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class DeactivateResponse
    {
        [DataMember]
        public int DeactivateStatus { get; set; }
    }
}
