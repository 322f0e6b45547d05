/*
 * Response carrying the system id as a string.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ReadSystemIdResponse
    {
        [DataMember]
        public string SystemId { get; set; }
    }
}
