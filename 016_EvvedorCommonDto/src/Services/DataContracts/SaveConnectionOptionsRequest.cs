/*
 * Request that saves a set of connection options as ConnectionOptionData items.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class SaveConnectionOptionsRequest
    {
        [DataMember]
        public IEnumerable<ConnectionOptionData> ConnectionOptionData { get; set; }
    }
}
