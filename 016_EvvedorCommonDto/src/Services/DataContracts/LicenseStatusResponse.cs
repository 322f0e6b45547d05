/*
 * License status reported as an integer code.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class LicenseStatusResponse
    {
        [DataMember]
        public int LicenseStatus { get; set; }
    }
}
