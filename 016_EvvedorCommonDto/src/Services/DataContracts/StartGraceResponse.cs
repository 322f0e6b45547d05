/*
 * Grace-start result naming the feature and base product, with the days left and a stacking flag.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class StartGraceResponse
    {
        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        /// <summary>
        /// This ComponentModel attribute only records zero as the default; it does not set the
        /// value, which is already zero as the int default.
        /// </summary>
        [DataMember]
        [System.ComponentModel.DefaultValue(0)]
        public int LicenseDaysLeft { get; set; }

        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public bool IsStackable { get; set; }

    }

}
