/*
 * Holds the identifying details of a device as six XML attributes on one element. The
 * parameterless constructor is for XmlSerializer. The other two constructors set every field. The
 * second one turns a FullyQualifiedReference into its string form before it delegates, so
 * deviceReference is always held as text.
 */
using System;
using System.Xml.Serialization;

using SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlType]
    [XmlRoot]
    public class DeviceDetails
    {
        [XmlAttribute]
        public ClassId classId;
        
        [XmlAttribute]
        public String classVersion;
        
        [XmlAttribute]
        public String deviceReference;
        
        [XmlAttribute]
        public String macAddress;
        
        [XmlAttribute]
        public String ipAddress;
        
        [XmlAttribute]
        public String modelName;

        public DeviceDetails() { }

        public DeviceDetails(ClassId classId, String classVersion, String deviceReference, String macAddress, String ipAddress, String modelName)
        {
            this.classId = classId;
            this.classVersion = classVersion;
            this.deviceReference = deviceReference;
            this.macAddress = macAddress;
            this.ipAddress = ipAddress;
            this.modelName = modelName;
        }

        /// <summary>
        /// deviceReference must not be null, because ToString is called on it before the call to
        /// the main constructor.
        /// </summary>
        public DeviceDetails(ClassId classId, String classVersion, FullyQualifiedReference deviceReference, String macAddress, String ipAddress, String modelName)
            : this(classId, classVersion, deviceReference.ToString(), macAddress, ipAddress, modelName) { }
    }
}
