/*
 * Describes a field controller as read from XML package data, and decides which files may be
 * transferred to it. Nullable raw properties hold exactly what the XML carried. Computed
 * properties turn them into typed values, with a fixed default whenever an element is absent.
 * CanAcceptFile applies fixed rules on the file kind and the transfer type when no file capability
 * list was supplied. Otherwise it requires a matching capability entry and, optionally, a high
 * enough current version.
 */
using System;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
    [Serializable]
    [GarvevexSerializableValue("ControllerPackageData")]
    [XmlRoot("FieldController")]
    public class Device
    {
        public Device()
        {
        }

        public string DeviceType { get; set; }

        public string DisplayName { get; set; }

        public string Name { get; set; }

        public string CodeNumber { get; set; }

        public string HardwareDisableCapability { get; set; }

        [XmlElement("ACSVersion", IsNullable = true)]
        public byte? AcsVersion { get; set; }

        [XmlElement("DMCSVersion", IsNullable = true)]
        public byte? DmcsVersion { get; set; }

        [XmlElement("Class", IsNullable = true)]
        public ushort? RawClass { get; set; }

        /// <summary>
        /// Falls back to KMCDTMDevice when RawClass is null or its conversion yields null.
        /// </summary>
        public ClassId Class => RawClass.AsClassId() ?? ClassId.KMCDTMDevice;

        [XmlElement("FCBusCommunicationIdentifier", IsNullable = true)]
        public ushort? RawFcBusCommunicationIdentifier { get; set; }

        /// <summary>
        /// The raw number is cast without a range check, so a value with no named member still
        /// becomes an enum value rather than the default.
        /// </summary>
        public FcBusCommunicationIdentifierSet FcBusCommunicationIdentifier => RawFcBusCommunicationIdentifier.HasValue
            ? (FcBusCommunicationIdentifierSet)RawFcBusCommunicationIdentifier.Value
            : FcBusCommunicationIdentifierSet.MacAddress;

        [XmlElement("TransferToDeviceType", IsNullable = true)]
        public ushort? RawTransferToDeviceType { get; set; }

        public TransferToDeviceType TransferToDeviceType => RawTransferToDeviceType.HasValue
            ? (TransferToDeviceType)RawTransferToDeviceType.Value
            : TransferToDeviceType.FixedFiles;

        [XmlElement("ProvisioningCapability", IsNullable = true)]
        public ProvisioningCapability RawProvisioningCapability { get; set; }

        /// <summary>
        /// When the element is absent, each read builds a new default object, so changes made to
        /// the returned instance are not kept.
        /// </summary>
        public ProvisioningCapability ProvisioningCapability => RawProvisioningCapability ?? new ProvisioningCapability
        {
            RawMinimumVersion = "0.0.0.0",
            RawProvisioningCapabilityValue = "0"
        };

        [XmlArray("Files")]
        [XmlArrayItem("File")]
        public FileCapability[] FileCapabilities { get; set; }

        /// <summary>
        /// A null currentVersion skips the minimum-version check and tests only whether the file
        /// kind is listed.
        /// </summary>
        public bool CanAcceptFile(FileOid fileOid, ExtendedVersion currentVersion = null)
        {
            if (FileCapabilities == null)
            {
                //  If our device does not report capabilities, we allow file transfers in the following cases
                //  MOI - always
                if (fileOid == FileOid.Moi ||
                    fileOid == FileOid.BootCode ||
                    fileOid == FileOid.MainCode)
                {
                    return true;
                }

                //  Backup MOI files are supported only by devices supporting background and switch files
                if (TransferToDeviceType == TransferToDeviceType.BackgroundAndSwitch &&
                    fileOid == FileOid.BackupMoi)
                {
                    return true;
                }

                // RadioCode is accepted only when the transfer type is the enum's zero value.
                if (TransferToDeviceType == default(TransferToDeviceType) &&
                    fileOid == FileOid.RadioCode)
                {
                    return true;
                }

                return false;
            }

            // Only the first entry for a file kind counts. An entry with minimum version 2.0 and a
            // current version of 1.5 gives false.
            var capability = System.Linq.Enumerable.FirstOrDefault(FileCapabilities, x => x.FileOid == fileOid);

            // With a capability list present, an unlisted file kind is rejected even for the kinds
            // that are always allowed above. This means an empty array rejects everything.
            return capability != null && (currentVersion == null || currentVersion >= capability.MinimumVersion);
        }
    }
}
