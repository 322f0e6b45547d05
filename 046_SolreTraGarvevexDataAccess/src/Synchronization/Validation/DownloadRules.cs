/*
 * Decides, for each kind of download target, whether a firmware or data download is needed,
 * returning a NeccessityType and a details string through an out parameter. The field-controller,
 * sensor-actuator-bus and radio checks read live attribute values from the device, compare them
 * with values from the CAF XML and with the newest matching package in the device cache, and then
 * pass both versions to GetActionNeccessityByFirmwareVersion, whose verdict depends on the
 * DeviceRole given. Early exits return Unfeasible with a reason string. The field-controller,
 * radio, checkout-file and remote-package checks also catch exceptions and report Unknown.
 * GetNonCafProvisioningTargets separately lists package resources for LocalDisplay devices that
 * the controller reports as eligible.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;
using SolreTra.Garvevex.DataAccess.Package;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement;
using SolreTra.Garvevex.DataAccess.Synchronization.Operation;
using SolreTra.Garvevex.DataAccess.Util;
using SolreTra.GarvevexIII.Constants;
using TraceLevel = System.Diagnostics.TraceLevel;
using Command = SolreTra.Garvevex.DataAccess.DataTypes.Command;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    public partial class DownloadRules
    {
        /// <summary>
        /// Instance number of the FC bus application object that GetNonCafProvisioningTargets reads
        /// the SAB operational status from.
        /// </summary>
        private const int ProvisionManagerInstance = 1;

        /// <summary>
        /// Element id the FC bus communication-mode attribute must report for
        /// GetRadioFirmwareRequirements to continue; any other value gives Unfeasible.
        /// </summary>
        private const int CommunicationModeWireless = 1;

        /// <summary>
        /// Instance number of the FC application object whose attached-graphics attribute
        /// GetCheckoutFileNeccessity reads.
        /// </summary>
        private const uint FcApplicationInstance = 7;

        /// <summary>
        /// Command ID of the single command that GetSaBusFirmwareRequirements submits to the
        /// compatibility check.
        /// </summary>
        private const byte AddSaBusDeviceCommandId = 1;

        /// <summary>
        /// Parameter ID in that command; its value is the router MAC address passed to
        /// GetSaBusFirmwareRequirements.
        /// </summary>
        private const ushort RouterMacAddressParameterId = 1;

        /// <summary>
        /// Selects the verdict GetActionNeccessityByFirmwareVersion gives for a newer package:
        /// FieldController gets Required or Recommended, SensorActuatorBus gets Optional, and Radio
        /// gets Recommended.
        /// </summary>
        public enum DeviceRole
        {
            FieldController,
            SensorActuatorBus,
            Radio
        }

        /// <summary>
        /// Checks a field controller on the FC bus against its CAF node in a fixed order: device
        /// family from DMCS, then ACS, then the CAF model number, then the cached package, and last
        /// the firmware versions. communicationType picks the addressing: DatalinkMacAddress reads
        /// by MAC address, and anything else reads by deviceInstanceNumber. On that path
        /// deviceInstanceNumber must be non-null, or the cast throws and the catch returns Unknown.
        /// dmcsValueFromCaf comes from the caller, while ACS and model are read from deviceNode
        /// here.
        /// </summary>
        public DataTypes.NeccessityType GetFcBusFirmwareRequirements(
            XmlNode deviceNode,
            ushort macAddress,
            uint? deviceInstanceNumber,
            uint instanceNumber,
            byte dmcsValueFromCaf,
            XmlNamespaceManager nsmgr,
            out string details, DeviceData.FcBusCommunicationIdentifierSet communicationType)
        {
            try
            {
                int dmcsValueFromDevice;
                // Both branches read the same DMCS attribute. Only the helper overload differs,
                // and the ushort or uint type of the first argument picks it.
                if (communicationType == DeviceData.FcBusCommunicationIdentifierSet.DatalinkMacAddress)
                {
                    dmcsValueFromDevice = GetAttributeValueFromDevice<int>(
                            macAddress,
                            (uint)DeviceData.FcBusDefaultIdentifierSet.DatalinkMacAddress,
                            ClassId.CID_FC_BUS_DEVICE,
                            ClassAttr.CLASS_ATTR_FC_BUS_NETWORK_DMCS);
                }
                else
                {
                    dmcsValueFromDevice = GetAttributeValueFromDevice<int>(
                            (uint)deviceInstanceNumber,
                            instanceNumber,
                            ClassId.CID_FC_BUS_DEVICE,
                            ClassAttr.CLASS_ATTR_FC_BUS_NETWORK_DMCS);
                }

                // A different device family is reported as Unfeasible, not Required, and no later
                // check runs.
                if (!(DeviceInfo.IsSameDeviceFamily((int)dmcsValueFromCaf, dmcsValueFromDevice)))
                {
                    details = string.Format(DetailString.GetString("DeviceFamilyMismatch"), dmcsValueFromCaf, dmcsValueFromDevice);
                    return DataTypes.NeccessityType.Unfeasible;
                }

                var acsValueFromCaf = CafDocumentUtil.GetPropertyValue<int>(deviceNode, ClassAttr.CLASS_ATTR_FC_BUS_NETWORK_ACS, nsmgr);
                int acsValueFromDevice;
                if (communicationType == DeviceData.FcBusCommunicationIdentifierSet.DatalinkMacAddress)
                {
                    acsValueFromDevice = GetAttributeValueFromDevice<int>(
                            macAddress,
                            (uint)DeviceData.FcBusDefaultIdentifierSet.DatalinkMacAddress,
                            ClassId.CID_FC_BUS_DEVICE,
                            ClassAttr.CLASS_ATTR_FC_BUS_NETWORK_ACS);
                }
                else
                {
                    acsValueFromDevice = GetAttributeValueFromDevice<int>(
                            (uint)deviceInstanceNumber,
                            instanceNumber,
                            ClassId.CID_FC_BUS_DEVICE,
                            ClassAttr.CLASS_ATTR_FC_BUS_NETWORK_ACS);
                }
                // Unlike a family mismatch, a differing ACS value is reported as Required and
                // stops before any package or version check.
                if (acsValueFromCaf != acsValueFromDevice)
                {
                    details = string.Format(DetailString.GetString("ACSValueMismatch"), acsValueFromCaf, acsValueFromDevice);
                    return DataTypes.NeccessityType.Required;
                }

                var modelFromCaf = CafDocumentUtil.GetPropertyValue<string>(deviceNode, ClassAttr.CLASS_ATTR_MODEL_NUMBER, nsmgr);
                if (string.IsNullOrEmpty(modelFromCaf))
                {
                    details = DetailString.GetString("ModelNotFoundInCaf");
                    return DataTypes.NeccessityType.Unfeasible;
                }

                // The device's FC bus firmware version comes from DeviceInfo, addressed the same
                // way as the attribute reads above.
                var deviceInfo = communicationType == DeviceData.FcBusCommunicationIdentifierSet.DatalinkMacAddress ? new DeviceInfo(macAddress) : new DeviceInfo((uint)deviceInstanceNumber);
                var deviceExtendedVersion = deviceInfo.FcbVersion;

                var deviceCache = CacheFactory.Instance.DeviceCache;
                // The return value is discarded; the call is made before the lookups that follow.
                deviceCache.GetPackages();
                // The first lookup narrows by model, DMCS and ACS; the ACS value is cast to a byte
                // for this call.
                var currentFcPackage = deviceCache.GetLatestPackageByProductCodeAndVersions(modelFromCaf, dmcsValueFromCaf, (byte)acsValueFromCaf);
                if (null == currentFcPackage)
                {
                    // In case the same FC package is uploaded without looking at the version match (ACS version).
                    currentFcPackage = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCode(modelFromCaf);
                    // The check ends as Unfeasible only when both the versioned lookup and the
                    // plain product-code lookup find nothing.
                    if (null == currentFcPackage)
                    {
                        details = string.Format(DetailString.GetString("PackageNotFoundForModel"), modelFromCaf);
                        return DataTypes.NeccessityType.Unfeasible;
                    }
                }

                Trace.WriteLine(TraceLevel.Info, string.Format(AgentString.Get("FoundPackage"), currentFcPackage.ResourcePath), "DownloadRules", "GetFcBusFirmwareRequirements");

                // Compare model numbers. where the display name is 13 characters, and the code is 13-XT-K0 we do a match
                if (!ModelValidator.IsDisplayNameAndCodeNumberMatch(currentFcPackage.DeviceData.FieldController.DisplayName, modelFromCaf))
                {
                    details = string.Format(DetailString.GetString("PackageNotFoundForModel"), modelFromCaf);
                    return DataTypes.NeccessityType.Unfeasible;
                }

                // When the cached package carries a different ACS version than the CAF, the
                // versions are never compared and the result is Unnecessary.
                if (currentFcPackage.DeviceData.FieldController.AcsVersion != acsValueFromCaf)
                {
                    details = DetailString.GetString("FirmwareUpToDate");
                    return DataTypes.NeccessityType.Unnecessary;
                }

                ExtendedVersion.TryParse(currentFcPackage.PackageInfo.BuildNumberString, out ExtendedVersion packageVersion);

                // With the FieldController role, a newer major or minor is Required and a newer
                // patch or build is Recommended.
                return GetActionNeccessityByFirmwareVersion(packageVersion, deviceExtendedVersion, DeviceRole.FieldController, out details);
            }
            catch (Exception ex)
            {
                // Any failure ends here as Unknown with the exception message as details, such as
                // a failed attribute read or a null deviceInstanceNumber on the instance-number
                // path.
                Trace.WriteLine(TraceLevel.Error, ex, typeof(DownloadRules), "GetFcBusFirmwareRequirements");
                details = ex.Message;
                return DataTypes.NeccessityType.Unknown;
            }
        }

        /// <summary>
        /// Checks whether the radio co-processor of a wireless FC bus device needs new firmware.
        /// Only MAC addressing is handled; InstanceNumber communication is Unfeasible at once. All
        /// three attributes are read before any is checked, so a failed read of any one goes to the
        /// catch and yields Unknown.
        /// </summary>
        public DataTypes.NeccessityType GetRadioFirmwareRequirements(
            ushort macAddress,
            out string details,
            DeviceData.FcBusCommunicationIdentifierSet communicationType)
        {
            try
            {
                if (communicationType == DeviceData.FcBusCommunicationIdentifierSet.InstanceNumber)
                {
                    details = DetailString.GetString("NotWirelessDevice");
                    return DataTypes.NeccessityType.Unfeasible;
                }
                // The transceiver version is read from the radio factory object, with the
                // SlotNumber identifier value as its instance number, not from the FC bus device
                // object.
                var transceiverVersion = GetAttributeValueFromDevice<string>(
                    macAddress,
                    (uint)DeviceData.FcBusDefaultIdentifierSet.SlotNumber,
                    ClassId.CID_RADIO_FACTORY,
                    ClassAttr.CLASS_ATTR_SERIAL_TRAND_VERSION);

                var communicationMode = GetAttributeValueFromDevice<CustomSerializableGarvevexEnum>(
                    macAddress,
                    (uint)DeviceData.FcBusDefaultIdentifierSet.DatalinkMacAddress,
                    ClassId.CID_FC_BUS_DEVICE,
                    ClassAttr.CLASS_ATTR_FC_BUS_COMM_MODE);

                var deviceModelNumber = GetAttributeValueFromDevice<string>(
                                                    macAddress,
                                                    (uint)DeviceData.FcBusDefaultIdentifierSet.DatalinkMacAddress,
                                                    ClassId.CID_FC_BUS_DEVICE,
                                                    ClassAttr.CLASS_ATTR_MODEL_NUMBER);

                if (communicationMode.ElementId != CommunicationModeWireless)
                {
                    details = DetailString.GetString("NotWirelessDevice");
                    return DataTypes.NeccessityType.Unfeasible;
                }

                // A null transceiver version is caught here, before the string methods below use
                // it.
                if (transceiverVersion == null)
                {
                    details = DetailString.GetString("WirelessDeviceMissingCoProcessor");
                    return DataTypes.NeccessityType.Unfeasible;
                }

                // The code prefix, derived from model number and transceiver version, names the
                // product looked up below and appears in the not-found message.
                string codePrefix = CommandHandler.DetermineRadioCodePrefix(deviceModelNumber, transceiverVersion);

                // Everything from the first hyphen on is dropped before parsing, so a transceiver
                // version of 2.1.4-b parses as 2.1.4; a value with no hyphen is parsed whole.
                var versionPortion = transceiverVersion;
                var pivot = transceiverVersion.IndexOf("-");
                if (pivot >= 0)
                {
                    versionPortion = transceiverVersion.Substring(0, pivot);
                }

                if (!ExtendedVersion.TryParse(versionPortion, out ExtendedVersion extendedVersion))
                {
                    details = DetailString.GetString("ParseCoProcessorFailed");
                    return DataTypes.NeccessityType.Unfeasible;
                }

                // Only the first resource the query returns for the prefix is compared.
                var radioPackage = PackageResourceInformationQuery.GetResourcesForProduct(DownloadAgent.GetResourceStrategyForRadioCode(), codePrefix).FirstOrDefault();
                if (null != radioPackage)
                {
                    // The Radio role maps any newer package, by major, minor, patch or build, to
                    // Recommended.
                    return GetActionNeccessityByFirmwareVersion(radioPackage.Version, extendedVersion, DeviceRole.Radio, out details);
                }

                details = string.Format(DetailString.GetString("PackageNotFoundForModel"), codePrefix);
                return DataTypes.NeccessityType.Unfeasible;
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex, typeof(DownloadRules), "GetRadioFirmwareRequirements");
                details = ex.Message;
            }

            // Reached only from the catch block, because every path in the try returns.
            return DataTypes.NeccessityType.Unknown;
        }

        /// <summary>
        /// Reads the attached-graphics count from the FC application object, by MAC address or by
        /// device instance number. A count of 0 maps to enum value 1 and any other count to enum
        /// value 2. A failed read gives Unknown with the incompatibilities string as details.
        /// </summary>
        public DataTypes.NeccessityType GetCheckoutFileNeccessity(ushort macAddress, uint? deviceInstanceNumber, uint instanceNumber, out string details, DeviceData.FcBusCommunicationIdentifierSet communicationType)
        {
            try
            {
                int attachedGraphics = communicationType == DeviceData.FcBusCommunicationIdentifierSet.DatalinkMacAddress ? 
                    GetAttributeValueFromDevice<int>(macAddress, FcApplicationInstance, ClassId.CID_FC_APPLICATION, ClassAttr.CLASS_ATTR_ATTACHED_GRAPHICS)
                    : GetAttributeValueFromDevice<int>((uint)deviceInstanceNumber, FcApplicationInstance, ClassId.CID_FC_APPLICATION, ClassAttr.CLASS_ATTR_ATTACHED_GRAPHICS);
                details = DetailString.GetString("ModelNotFoundInCaf");
                return (DataTypes.NeccessityType)(attachedGraphics == 0 ? 1 : 2);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex, typeof(DownloadRules), "GetCheckoutFileRequirements");
                details = DetailString.GetString("IncompatibilitiesFound");
            }

            return DataTypes.NeccessityType.Unknown;
        }

        /// <summary>
        /// Decides on the remote package, starting from knownMainVersion or, when that is null,
        /// from the software main revision read from the device. A main version below
        /// minimumVersion is Unfeasible. Otherwise provisioning resources are taken from the CAF
        /// document and the final verdict comes from GetRemotePackageNecessityAssumedFeasible.
        /// </summary>
        public DataTypes.NeccessityType GetRemotePackageNecessity(
            XmlDocument cafData,
            ExtendedVersion knownMainVersion,
            ExtendedVersion minimumVersion,
            ushort macAddress,
            uint? deviceInstanceNumber,
            DeviceData.FcBusCommunicationIdentifierSet communicationType,
            out string details)
        {
            ExtendedVersion mainVersion = knownMainVersion;
            IEnumerable<DeviceData.DeviceResource> cafResources;
            try
            {
                if (mainVersion == null)
                {
                    mainVersion = ExtendedVersion.Parse(
                        communicationType == DeviceData.FcBusCommunicationIdentifierSet.DatalinkMacAddress ?
                        GetAttributeValueFromDevice<string>(
                        macAddress,
                        (uint)DeviceData.FcBusDefaultIdentifierSet.DatalinkMacAddress,
                        ClassId.CID_FC_BUS_DEVICE,
                        ClassAttr.CLASS_ATTR_SOFTWARE_MAIN_REV) : GetAttributeValueFromDevice<string>(
                        (uint)deviceInstanceNumber,
                        (uint)DeviceData.FcBusDefaultIdentifierSet.DatalinkMacAddress,
                        ClassId.CID_FC_BUS_DEVICE,
                        ClassAttr.CLASS_ATTR_SOFTWARE_MAIN_REV));
                }

                // A main version equal to the minimum passes; only a strictly lower one is
                // rejected.
                if (mainVersion < minimumVersion)
                {
                    details = string.Format(DetailString.GetString("PatchBuildRecommended"), FileOid.RemotePackage);
                    return DataTypes.NeccessityType.Unfeasible;
                }

                // The retrieval strategy over cafData is assigned in the object initializer,
                // before GetProvisioningResources runs on this DeviceInfo.
                cafResources = new DeviceInfo(0) { DataRetrievalStrategy = new FileDataRetrievalStrategy(cafData) }.GetProvisioningResources();
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, $"{AgentString.Get("ErrorWhileReading")}: {ex}", "DownloadRules", "GetRemotePackageNecessity");
                details = DetailString.GetString("ErrorDeterminingNecessity");
                return DataTypes.NeccessityType.Unknown;
            }

            // Select is deferred, so GetProvisioningResource runs for each resource only when the
            // returned sequence is enumerated.
            var provisioningResources = cafResources.Select(resource => resource.GetProvisioningResource());

            return GetRemotePackageNecessityAssumedFeasible(provisioningResources, macAddress, deviceInstanceNumber, communicationType, out details);
        }

        /// <summary>
        /// Lists package resources for subordinate devices in the controller's SAB provisioner
        /// status. A child counts only if its provisioning state is supported, its transfer type is
        /// neither None nor NotPermitted, a cached package exists for its model name, and that
        /// package's device type is LocalDisplay. If the status cannot be read, the result is an
        /// empty sequence rather than an exception.
        /// </summary>
        public static IEnumerable<DeviceData.DeviceResource> GetNonCafProvisioningTargets(
            ushort macAddress,
            uint? deviceInstanceNumber,
            DeviceData.FcBusCommunicationIdentifierSet communicationType)
        {
            Trace.WriteLine(TraceLevel.Info, $"Retrieve SABP Status {macAddress},{deviceInstanceNumber},{communicationType}", "DownloadRules", "GetNonCafProvisioningTargets");
            SensorActuatorBusProvisionerStatus sabpStatus;
            try
            {
                var sabStatus = communicationType == DeviceData.FcBusCommunicationIdentifierSet.DatalinkMacAddress ? GetAttributeValueFromDevice<DataTypes.GarvevexList>(
                    macAddress,
                    ProvisionManagerInstance,
                    ClassId.CID_FC_BUS_APPLICATION,
                    ClassAttr.CLASS_ATTR_SAB_OPERATIONAL_SAB_STATUS) : GetAttributeValueFromDevice<DataTypes.GarvevexList>(
                    (uint)deviceInstanceNumber,
                    ProvisionManagerInstance,
                    ClassId.CID_FC_BUS_APPLICATION,
                    ClassAttr.CLASS_ATTR_SAB_OPERATIONAL_SAB_STATUS);
                sabpStatus = new SensorActuatorBusProvisionerStatus(sabStatus);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Warning, "Could not read online SABP_STATUS_ATTR", "DownloadRules", "GetNonCafProvisioningTargets");
                Trace.WriteLine(TraceLevel.Warning, ex, "DownloadRules", "GetNonCafProvisioningTargets");
                return Enumerable.Empty<DeviceData.DeviceResource>();
            }

            // The HashSet merges resources that several children share, using DeviceResource
            // equality, so each is returned once.
            var onlineResources = new HashSet<DeviceData.DeviceResource>();
            foreach (var child in sabpStatus.Devices)
            {
                if (child.ProvisioningState == SubordinateDeviceProvisionerState.NotSupported || child.TransferType == DeviceData.TransferToDeviceType.None || child.TransferType == DeviceData.TransferToDeviceType.NotPermitted)
                {
                    Trace.WriteLine(TraceLevel.Verbose, "Skipping " + child.ModelName + ": reported by controller as ineligible", "DownloadRules", "GetNonCafProvisioningTargets");
                    continue;
                }

                var package = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCode(child.ModelName);
                if (null == package)
                {
                    Trace.WriteLine(TraceLevel.Verbose, "Skipping " + child.ModelName + ": no package", "DownloadRules", "GetNonCafProvisioningTargets");
                    continue;
                }

                // The provisioning process will reset some field controllers, so we want to ensure
                // we only include the LocalDisplay resource that is supported as part of the online
                // provisioning scheme
                if (package.DeviceData.FieldController.DeviceType != "LocalDisplay")
                {
                    Trace.WriteLine(TraceLevel.Verbose, "Skipping " + child.ModelName + ": not covered by online device provisioning", "DownloadRules", "GetNonCafProvisioningTargets");
                    continue;
                }

                Trace.WriteLine(TraceLevel.Info, $"Detected LocalDisplay to add to provisioning data: {child.ModelName} @ {child.MacAddress}", "DownloadRules", "GetNonCafProvisioningTargets");
                // Every resource in a qualifying package is added, not only the firmware.
                foreach (var resource in package.GetResources())
                {
                    Trace.WriteLine(TraceLevel.Info, child.ModelName + " package has " + resource.Name, "DownloadRules", "GetNonCafProvisioningTargets");
                    onlineResources.Add(resource);
                }
            }

            return onlineResources;
        }

        public DataTypes.NeccessityType GetActionNeccessityByFirmwareVersion(ExtendedVersion packageFirmwareVersion, ExtendedVersion deviceFirmwareVersion, DeviceRole deviceType, out string details)
        {
            if (packageFirmwareVersion.Major > deviceFirmwareVersion.Major ||
                (packageFirmwareVersion.Major == deviceFirmwareVersion.Major &&
                 packageFirmwareVersion.Minor > deviceFirmwareVersion.Minor))
            {
                if (deviceType == DeviceRole.FieldController)
                {
                    details = string.Format(DetailString.GetString("MajorMinorRequired"), packageFirmwareVersion.ToString());
                    return DataTypes.NeccessityType.Required;
                }

                if (deviceType == DeviceRole.SensorActuatorBus)
                {
                    details = string.Format(DetailString.GetString("OptionalFirmwareAvailable"), deviceFirmwareVersion.ToString(), packageFirmwareVersion.ToString());
                    return DataTypes.NeccessityType.Optional;
                }

                if (deviceType == DeviceRole.Radio)
                {
                    details = string.Format(DetailString.GetString("PatchBuildRecommended"), packageFirmwareVersion.ToString());
                    return DataTypes.NeccessityType.Recommended;
                }
            }

            // With a defined role, reaching this line means the package is not newer in major or
            // minor. An older major or minor means the device is ahead.
            if (packageFirmwareVersion.Major < deviceFirmwareVersion.Major ||
                (packageFirmwareVersion.Major == deviceFirmwareVersion.Major &&
                 packageFirmwareVersion.Minor < deviceFirmwareVersion.Minor))
            {
                details = DetailString.GetString("FirmwareUpToDate");
                return DataTypes.NeccessityType.Unnecessary;
            }

            if (packageFirmwareVersion.Patch > deviceFirmwareVersion.Patch ||
                (packageFirmwareVersion.Patch == deviceFirmwareVersion.Patch &&
                 packageFirmwareVersion.Build > deviceFirmwareVersion.Build))
            {
                if (deviceType == DeviceRole.FieldController || deviceType == DeviceRole.Radio)
                {
                    details = string.Format(DetailString.GetString("PatchBuildRecommended"), packageFirmwareVersion.ToString());
                    return DataTypes.NeccessityType.Recommended;
                }

                if (deviceType == DeviceRole.SensorActuatorBus)
                {
                    details = string.Format(DetailString.GetString("OptionalFirmwareAvailable"), deviceFirmwareVersion.ToString(), packageFirmwareVersion.ToString());
                    return DataTypes.NeccessityType.Optional;
                }
            }

            details = DetailString.GetString("FirmwareUpToDate");
            return DataTypes.NeccessityType.Unnecessary;
        }

        /// <summary>
        /// Checks a device on the sensor-actuator bus behind the given router in this order:
        /// compatibility of adding the device, reachability, CAF product code, controller info,
        /// cached package, display-name match, then the versions with the SensorActuatorBus role,
        /// which never gives Required. This method has no catch, so exceptions reach the caller.
        /// Unlike the FC check, it has no fallback lookup without the device family.
        /// </summary>
        public DataTypes.NeccessityType GetSaBusFirmwareRequirements(XmlNode deviceNode, ushort macAddress, uint instanceNumber, ushort routerMacAddress, byte deviceFamily, XmlNamespaceManager nsmgr, out string details)
        {
            // The property is read and its value discarded; the read happens before the
            // incompatibility query below.
            _ = LoadCompatibilityAgent.Instance.LoadRuleSupplier;

            Command command = new Command() { ID = AddSaBusDeviceCommandId, Parameters = new CommandParameter[] { new CommandParameter(RouterMacAddressParameterId, routerMacAddress) } };
            // Any incompatibility reported for this single command makes the download Unfeasible.
            if (LoadCompatibilityAgent.Instance.GetApplicationIncompatibilities(new GarvevexListOf<Command>() { command }).Count > 0)
            {
                details = DetailString.GetString("IncompatibilitiesFound");
                return DataTypes.NeccessityType.Unfeasible;
            }

            OnlineDataRetrievalStrategy onlineRetrieval = new OnlineDataRetrievalStrategy();
            // The status must be exactly Online; every other status is reported as unreachable.
            if (onlineRetrieval.GetSabDeviceStatus(macAddress, routerMacAddress) != SabBusDeviceStatus.Online)
            {
                details = DetailString.GetString("DeviceUnreachable");
                return DataTypes.NeccessityType.Unfeasible;
            }

            var currentDeviceModelNumber = CafDocumentUtil.GetPropertyValue<string>(deviceNode, ClassAttr.CLASS_ATTR_SAB_NETWORK_APPLICATION_PRODUCT_CODE, nsmgr);
            if (string.IsNullOrEmpty(currentDeviceModelNumber))
            {
                details = DetailString.GetString("ModelNotFoundInCaf");
                return DataTypes.NeccessityType.Unfeasible;
            }

            // A null controller info is also reported as unreachable.
            var deviceInformation = onlineRetrieval.GetControllerInfo(macAddress, routerMacAddress);
            if (null == deviceInformation)
            {
                details = DetailString.GetString("DeviceUnreachable");
                return DataTypes.NeccessityType.Unfeasible;
            }

            // If the firmware version from the device does not parse, the comparison below is
            // skipped and the result is Unknown.
            bool deviceVersionParsed = ExtendedVersion.TryParse(deviceInformation.FirmwareVersion, out ExtendedVersion deviceVersion);
            var deviceCache = CacheFactory.Instance.DeviceCache;
            deviceCache.GetPackages();
            var currentDevicePackage = deviceCache.GetLatestPackageByProductCodeAndVersions(currentDeviceModelNumber, deviceFamily);
            if (null == currentDevicePackage)
            {
                details = string.Format(DetailString.GetString("PackageNotFoundForModel"), currentDeviceModelNumber);
                return DataTypes.NeccessityType.Unfeasible;
            }

            Trace.WriteLine(TraceLevel.Info, string.Format(AgentString.Get("FoundPackage"), currentDevicePackage.ResourcePath), "DownloadRules", "GetSaBusFirmwareRequirements");

            // Compare model numbers. where the display name is 13 characters, and the code is 13-XT-K0 we do a match
            if (!ModelValidator.IsDisplayNameAndCodeNumberMatch(currentDevicePackage.DeviceData.FieldController.DisplayName, currentDeviceModelNumber))
            {
                details = string.Format(DetailString.GetString("PackageNotFoundForModel"), currentDeviceModelNumber);
                return DataTypes.NeccessityType.Unfeasible;
            }

            // Both the package and device versions must parse; if either fails, the result is
            // Unknown.
            if (!ExtendedVersion.TryParse(currentDevicePackage.PackageInfo.BuildNumberString, out ExtendedVersion packageVersion) || !deviceVersionParsed)
            {
                details = DetailString.GetString("ErrorDeterminingNecessity");
                return DataTypes.NeccessityType.Unknown;
            }

            return GetActionNeccessityByFirmwareVersion(packageVersion, deviceVersion, DeviceRole.SensorActuatorBus, out details);
        }

        /// <summary>
        /// Returns true only when no object node of the N2 device class is found under the CAF
        /// document's first child.
        /// </summary>
        public bool IsN2Feasible(XmlDocument cafXml, XmlNamespaceManager nsmgr)
        {
            return cafXml.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(ClassId.CID_N2_DEVICE), nsmgr) == null;
        }

        /// <summary>
        /// Reads one attribute by MAC address through a new OnlineDataRetrievalStrategy and
        /// converts it with Convert.ChangeType. A value already of type T is returned as is; any
        /// other value must be convertible, or an InvalidCastException is thrown. A null value
        /// passes only for reference types such as string, and the radio check then reports a
        /// missing co-processor.
        /// </summary>
        internal static T GetAttributeValueFromDevice<T>(ushort macAddress, uint instanceNumber, ClassId classId, ClassAttr classAttr)
        {
            var retrievalStrategy = new OnlineDataRetrievalStrategy();
            var val = retrievalStrategy.ReadAttrValue(macAddress, new GarvevexBACoid(classId, instanceNumber), classAttr);
            return (T)Convert.ChangeType(val, typeof(T));
        }

        /// <summary>
        /// Does the same read addressed by device instance number. Overload resolution picks this
        /// version when the first argument is uint, and the attribute id is narrowed to ushort for
        /// this ReadAttrValue call.
        /// </summary>
        internal static T GetAttributeValueFromDevice<T>(uint deviceInstanceNumber, uint instanceNumber, ClassId classId, ClassAttr classAttr)
        {
            BaseDataRetrievalStrategy retrievalStrategy = new OnlineDataRetrievalStrategy();
            var val = retrievalStrategy.ReadAttrValue(deviceInstanceNumber, new GarvevexBACoid(classId, instanceNumber), (ushort)classAttr);
            return (T)Convert.ChangeType(val, typeof(T));
        }
    }
}
