/*
 * Message header contract with a user id, a role and a token serialized as a byte array.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
	[DataContract]
    public class ClcMessageHeader
    {
		[DataMember]
        public string UserId { get; set; }

		[DataMember]
        public string UserRole { get; set; }

        [DataMember]
        public byte[] Token { get; set; }
    }
}
