/*
 * Activation result holding one Responsev4 entry per feature; each entry adds stacking and
 * background-license flags to the fields of the older response.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ActivateResponsev4
    {
        [DataMember]
        public List<Responsev4> Response { get; set; }
         /// <summary>
         /// The empty list applies only to objects built in code; deserialization does not run
         /// constructors, so Response then holds whatever the incoming data supplies.
         /// </summary>
         public ActivateResponsev4()
        {
            Response = new List<Responsev4>();
        }
    }

    [DataContract]
    public class Responsev4
    {
        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public bool UpdateMachineTagNotifier { get; set; }

        [DataMember]
        public GetMachineTagResponse MachineTag { get; set; }

        [DataMember]
        public bool IsStackable { get; set; }

        [DataMember]
        public bool IsBackgroundLicense { get; set; }

    }

   
}
