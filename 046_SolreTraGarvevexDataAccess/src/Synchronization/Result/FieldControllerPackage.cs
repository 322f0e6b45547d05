using System;
using System.IO.Compression;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Result
{
    /// <summary>
    /// This is serialized under the element name FieldControllerPackage both by the Garvevex
    /// serializer and by XmlSerializer.
    /// </summary>
    [Serializable, GarvevexSerializableValue("FieldControllerPackage"), XmlRoot("FieldControllerPackage")]
    public class FieldControllerPackage
    {
        public DeviceData.DeviceData Hardware { get; set; }

        public Licenses Licenses { get; set; }

        /// <summary>
        /// Holds one Licenses entry per sensor-actuator bus device, separate from the controller's
        /// own Licenses.
        /// </summary>
        public Licenses[] SABLicenses { get; set; }
    }
}
