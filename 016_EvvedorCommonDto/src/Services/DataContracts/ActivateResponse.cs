/*
 * Single-feature activation result carrying the feature's name and version, a machine tag notifier
 * flag and the machine tag data.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    [System.ObsoleteAttribute("This class is obsolete. Use ActivateResponseV4 instead.")]
    public class ActivateResponse
    {
        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public bool UpdateMachineTagNotifier { get; set; }

        [DataMember]
        public GetMachineTagResponse MachineTag { get; set; }

    }

}
