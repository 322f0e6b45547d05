/*
 * Builds a download plan from a CAF configuration document. For each device object it works out
 * how the device is addressed, then asks DownloadRules how necessary each firmware, checkout-file
 * and remote-package transfer is. GetDownloadActions walks the device objects, skipping SA bus
 * ones, and fills one DeviceLoadAction per node. GetFirmwareRequirements supplies the main, boot
 * and radio code actions, and the last entry also receives the checkout-file and remote-package
 * actions. Without a CAF document only a radio-code check for the constructor's MAC address is
 * produced. Failures are traced and make the whole result null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using SolreTra.Garvevex.DataAccess.Communication;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.Garvevex.DataAccess.Util;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.Garvevex.DataAccess.Synchronization.Operation;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    public class DownloadActions
    {
        /// <summary>
        /// MAC address given to devices reached by instance number, and the final fallback when no
        /// FC bus MAC address can be found.
        /// </summary>
        private const ushort IpControllerMacAddress = 4;

        private readonly XmlDocument _cafXml;
        private readonly XmlDocument _deviceXml;
        private readonly DownloadRules _ruleSet = new DownloadRules();
        /// <summary>
        /// Optional overrides that apply only to the FC bus device in MAC-address mode; the
        /// radio-only path cannot work without _macAddress.
        /// </summary>
        private readonly ushort? _macAddress;
        private readonly uint? _instanceNumber;
        private readonly XmlNamespaceManager _nsmgr;


        /// <summary>
        /// With a null document, _deviceXml and _nsmgr stay null, so only the radio-only path can
        /// run and every XPath-based method would fail.
        /// </summary>
        public DownloadActions(XmlDocument cafXml, ushort? macAddress, uint? instanceNumber)
        {
            _cafXml = cafXml;
            _macAddress = macAddress;
            _instanceNumber = instanceNumber;

            if (cafXml != null)
            {
                _deviceXml = CafDocumentUtil.GetDevices(cafXml);

                _nsmgr = new XmlNamespaceManager(_deviceXml.NameTable);
                // XPath queries use the jalberio prefix, bound to the namespace of the first element
                // two levels down; the devices document must have at least that depth.
                _nsmgr.AddNamespace("jalberio", _deviceXml.FirstChild.FirstChild.NamespaceURI);
            }
        }

        /// <summary>
        /// A null document selects the radio-only path. Otherwise any exception, such as a device
        /// element that lacks a ref attribute, discards the partly built list and yields null.
        /// </summary>
        public DeviceLoadActions GetDownloadActions()
        {
            // radio-only
            if (_cafXml == null)
            {
                return GetDownloadActionsRadioOnly();
            }

            try
            {
                var loadActions = new List<DeviceLoadAction>();
                FcBusCommunicationIdentifierSet? communicationType = null;
                // Declared outside the loop, so a device handled in MAC-address mode picks up the
                // instance number of the most recent instance-addressed device before it, or null
                // if none came first.
                uint? deviceInstanceNumber = null;
                DeviceLoadAction lastLoadAction = null;
                // When the loop ends, this holds the mode of the last non-SA node processed, and
                // that mode is used for the extra actions on the last entry.
                FcBusCommunicationIdentifierSet loadActionType = FcBusCommunicationIdentifierSet.MacAddress;
                string reference = null;

                foreach (XmlNode deviceNode in _deviceXml.FirstChild.ChildNodes)
                {
                    // Each direct child of the devices root is one device object, classified by
                    // its ref attribute.
                    var busType = GetBusType(deviceNode);

                    // SA bus nodes get no entry. FC bus and unknown nodes do, and the unknown ones
                    // get the model text Unknown.
                    if (busType != BusType.SABus)
                    {
                        var model = GetModel(deviceNode, busType);

                        // The addressing mode is decided per model by the current connection, so
                        // devices in one document can use different modes.
                        loadActionType =
                            ConnectionAgent.Instance.DetermineFcBusCommunicationIdentifierForCurrentConnection(model);
                        
                        if (!communicationType.HasValue)
                        {
                            communicationType = loadActionType;
                        }

                        DeviceLoadAction loadAction;
                        // Instance-number mode: the device is reached through the fixed IP
                        // controller MAC address. Its BACnet instance number, read as an int and
                        // cast to uint, fills both instance fields, so they are always equal here.
                        if (loadActionType == FcBusCommunicationIdentifierSet.InstanceNumber)
                        {
                            deviceInstanceNumber =
                                (uint)
                                    CafDocumentUtil.GetPropertyValue<int>(deviceNode, ClassAttr.BACnetInstanceNumber,
                                        _nsmgr);

                            loadAction = new DeviceLoadAction
                            {
                                Model = GetModel(deviceNode, busType),
                                Name =
                                    CafDocumentUtil.GetPropertyValue<string>(deviceNode, ClassAttr.OidName,
                                        _nsmgr),
                                MacAddress = IpControllerMacAddress,
                                DeviceInstanceNumber = deviceInstanceNumber,
                                InstanceNumber = deviceInstanceNumber!=null?deviceInstanceNumber.Value:0,
                                BusType = busType
                            };
                        }
                        else
                        {
                            // MAC-address mode: for the FC bus device the constructor overrides
                            // win when they are given. Otherwise the MAC address comes from the
                            // node's masked device identifier and the instance number from its
                            // BACnet instance number property.
                            loadAction = new DeviceLoadAction
                            {
                                Model = GetModel(deviceNode, busType),
                                Name =
                                    CafDocumentUtil.GetPropertyValue<string>(deviceNode, ClassAttr.OidName,
                                        _nsmgr),
                                MacAddress = busType == BusType.FCBus && _macAddress.HasValue
                                    ? _macAddress.Value
                                    : CafDocumentUtil.GetPropertyValue<ushort>(deviceNode,
                                        ClassAttr.BACnetMaskedDeviceIdentifier, _nsmgr),
                                DeviceInstanceNumber = deviceInstanceNumber,
                                InstanceNumber =
                                    (uint)
                                        (busType == BusType.FCBus && _instanceNumber.HasValue
                                            ? (int) _instanceNumber.Value
                                            : CafDocumentUtil.GetPropertyValue<int>(deviceNode,
                                                ClassAttr.BACnetInstanceNumber, _nsmgr)),
                                BusType = busType
                            };
                        }

                        // Only nodes with attributes get firmware actions and can become the last
                        // entry. A node without attributes is still added, with Actions left null.
                        if (deviceNode.Attributes != null)
                        {
                            reference = deviceNode.Attributes["ref"].Value;
                            // The router MAC address is the device's own for FC bus. For any other
                            // bus it comes from GetFcBusMacAddress. For example, an unknown-bus
                            // node after an FC bus entry with MAC 12 passes 12.
                            loadAction.Actions = GetFirmwareRequirements(reference, loadAction.MacAddress, loadAction.DeviceInstanceNumber,
                                loadAction.InstanceNumber, loadAction.BusType,
                                loadAction.BusType == BusType.FCBus ? loadAction.MacAddress : GetFcBusMacAddress(loadActions), loadActionType);
                            lastLoadAction = loadAction;
                        }

                        loadActions.Add(loadAction);
                    }
                }

                //extra operations on last load action, so it's always known if dynamic devices are supported
                if (lastLoadAction != null)
                {
                    // Both extra actions go on the last entry that has actions. They use
                    // loadActionType from the loop's final non-SA node, which can differ from the
                    // entry's own mode if a later node had no attributes.
                    lastLoadAction.Actions.Add(GetCheckoutFileRequirements(lastLoadAction.MacAddress,
                        lastLoadAction.DeviceInstanceNumber, lastLoadAction.InstanceNumber, loadActionType));
                    lastLoadAction.Actions.Add(GetRemotePackageRequirements(lastLoadAction.MacAddress,
                        lastLoadAction.DeviceInstanceNumber, loadActionType));
                }

                return new DeviceLoadActions {LoadActions = loadActions};
            }
            catch (Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, typeof(DownloadActions), "GetDownloadActions");
                return null;
            }
        }

        /// <summary>
        /// FC bus models come from the index product model property and SA bus models from the
        /// product model number. Any other bus yields the enum name Unknown, which no package
        /// lookup is expected to match.
        /// </summary>
        internal string GetModel(XmlNode node, BusType busType)
        {
            switch (busType)
            {
                case BusType.FCBus:
                    return CafDocumentUtil.GetPropertyValue<string>(node, ClassAttr.IndexProductModel, _nsmgr);
                case BusType.SABus:
                    return CafDocumentUtil.GetPropertyValue<string>(node, ClassAttr.ProductModelNumber, _nsmgr);
            }

            return BusType.Unknown.ToString();
        }

        /// <summary>
        /// An exact match with the root object reference means FC bus, and a prefix match with the
        /// SA bus reference means SA bus. Anything else, or a node without attributes, is Unknown.
        /// A node that has attributes but no ref attribute throws.
        /// </summary>
        internal static BusType GetBusType(XmlNode objectNode)
        {
            if (objectNode.Attributes != null)
            {
                string reference = objectNode.Attributes["ref"].Value;
                if (reference.Equals(CafFile.RootObjectRef))
                {
                    return BusType.FCBus;
                }
                if (reference.StartsWith(CafFile.SaBusObjectRef))
                {
                    return BusType.SABus;
                }
            }

            return BusType.Unknown;
        }

        /// <summary>
        /// Searches in order: the first FC bus entry already built, then the root object's masked
        /// device identifier, then the fixed IP controller address. Only entries added before the
        /// current device are seen.
        /// </summary>
        internal ushort GetFcBusMacAddress(IEnumerable<DeviceLoadAction> loadActions)
        {
            var action = loadActions.FirstOrDefault(x => x.BusType == BusType.FCBus);
            if (action != null) return action.MacAddress;

            var controllerNode = _deviceXml.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(CafFile.RootObjectRef), _nsmgr);
            if (controllerNode != null)
            {
                return CafDocumentUtil.GetPropertyValue<ushort>(controllerNode, ClassAttr.BACnetMaskedDeviceIdentifier,
                    _nsmgr);
            }

            return IpControllerMacAddress;
        }

        /// <summary>
        /// Always returns three actions in the order main code, boot code, radio code. Main and
        /// boot share one necessity and one detail text.
        /// </summary>
        private List<DeviceAction> GetFirmwareRequirements(string reference, ushort macAddress, uint? deviceInstanceNumber, uint instanceNumber, BusType busType,
            ushort routerMacAddress, FcBusCommunicationIdentifierSet communicationType)
        {
            var n2Details = string.Empty;
            var radioDetails = string.Empty;
            NeccessityType cCodeNeccessity = NeccessityType.Unknown;
            NeccessityType radioCodeNeccessity = NeccessityType.Unknown;

            // When N2 is unfeasible, both code actions are Unfeasible, while the radio action
            // stays Unknown with empty details.
            if (!_ruleSet.IsN2Feasible(_cafXml, _nsmgr))
            {
                n2Details = DetailString.GetString("N2Unfeasible");
                cCodeNeccessity = NeccessityType.Unfeasible;
            }
            else
            {
                // The rules compare against the CAF object named by the device's reference, plus
                // the co-family type of the root object, which is the same value for every device.
                var comparingNode = _cafXml.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(reference), _nsmgr);
                var coProcessorNode = CafDocumentUtil.GetPropertyValue<byte>(
                    _cafXml.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(CafFile.RootObjectRef),
                        _nsmgr), ClassAttr.IndexCofamilyType, _nsmgr);

                switch (busType)
                {
                    case BusType.FCBus:
                        // Only FC bus devices get a radio assessment. It uses the same MAC address
                        // and communication mode as the code check.
                        cCodeNeccessity = _ruleSet.GetFcBusFirmwareRequirements(comparingNode, macAddress, deviceInstanceNumber, instanceNumber,
                            coProcessorNode, _nsmgr, out n2Details, communicationType);
                        radioCodeNeccessity = _ruleSet.GetRadioFirmwareRequirements(macAddress, out radioDetails, communicationType);
                        break;
                    // SA bus devices keep radio at Unknown. Any other bus type leaves all three
                    // actions Unknown with empty details.
                    case BusType.SABus:
                        cCodeNeccessity = _ruleSet.GetSaBusFirmwareRequirements(comparingNode, macAddress, instanceNumber,
                            routerMacAddress, coProcessorNode, _nsmgr, out n2Details);
                        break;
                }
            }

            return new List<DeviceAction>
            {
                new DeviceAction
                {
                    Type = OperationType.TransferMainCodeToDevice,
                    Neccessity = cCodeNeccessity,
                    Details = n2Details
                },
                new DeviceAction
                {
                    Type = OperationType.TransferBootCodeToDevice,
                    Neccessity = cCodeNeccessity,
                    Details = n2Details
                },
                new DeviceAction
                {
                    Type = OperationType.TransferRadioCodeToDevice,
                    Neccessity = radioCodeNeccessity,
                    Details = radioDetails
                }
            };
        }

        /// <summary>
        /// Used when no CAF document was given. It yields one FC bus entry for the constructor MAC
        /// address, holding only the radio action evaluated in MAC-address mode. A null MAC address
        /// makes .Value throw, which is traced and returns null.
        /// </summary>
        private DeviceLoadActions GetDownloadActionsRadioOnly()
        {
            try
            {
                var loadAction = new List<DeviceLoadAction>();

                var deviceAction = new DeviceLoadAction
                {
                    MacAddress = _macAddress.Value,
                    BusType = BusType.FCBus
                };

                deviceAction.Actions = GetFirmwareRequirementsRadioOnly(deviceAction.MacAddress);
                loadAction.Add(deviceAction);
                return new DeviceLoadActions { LoadActions = loadAction };
            }
            catch (Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, typeof(DownloadActions), "GetDownloadActionsRadioOnly");
                return null;
            }
        }

        private List<DeviceAction> GetFirmwareRequirementsRadioOnly(ushort macAddress)
        {
            NeccessityType neccessity;
            string details;
            neccessity = _ruleSet.GetRadioFirmwareRequirements(macAddress, out details, FcBusCommunicationIdentifierSet.MacAddress);
            return new List<DeviceAction>
            {
                new DeviceAction
                {
                    Type = OperationType.TransferRadioCodeToDevice,
                    Neccessity = neccessity,
                    Details = details
                }
            };
        }

        /// <summary>
        /// Unfeasible when N2 is unfeasible, when no cached package matches the root controller's
        /// model and co-processor versions, or when that package's field controller cannot accept a
        /// checkout file. Otherwise DownloadRules decides.
        /// </summary>
        private DeviceAction GetCheckoutFileRequirements(ushort macAddress, uint? deviceInstanceNumber, uint instanceNumber,
            FcBusCommunicationIdentifierSet communicationType)
        {
            var details = string.Empty;
            NeccessityType neccessity;

            if (!_ruleSet.IsN2Feasible(_cafXml, _nsmgr))
            {
                neccessity = NeccessityType.Unfeasible;
                details = DetailString.GetString("N2Unfeasible");
            }
            else
            {
                var comparingNode = _cafXml.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(CafFile.RootObjectRef), _nsmgr);

                var model = GetModel(comparingNode, BusType.FCBus);
                // The co-family type acts as the major version and the co-version as the minor
                // version. Together with the model they select the latest package from the device
                // cache.
                var majorCoProcessorVersion = CafDocumentUtil.GetPropertyValue<byte>(comparingNode,
                    ClassAttr.IndexCofamilyType, _nsmgr);
                var minorCoProcessorVersion = CafDocumentUtil.GetPropertyValue<byte>(comparingNode,
                    ClassAttr.IndexCoVersion, _nsmgr);

                var package = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(model, majorCoProcessorVersion, minorCoProcessorVersion);


                // checkout file to load is supported?
                if (package == null ||
                    !package.DeviceData.FieldController.CanAcceptFile(FileOid.Checkout, null))
                {
                    details = DetailString.GetString("IncompatibilitiesFound");
                    neccessity = NeccessityType.Unfeasible;
                }
                else
                {
                    neccessity = _ruleSet.GetCheckoutFileNeccessity(macAddress, deviceInstanceNumber, instanceNumber, out details, communicationType);
                }
            }

            return new DeviceAction
            {
                Type = OperationType.TransferCheckoutFileToDevice,
                Neccessity = neccessity,
                Details = details
            };
        }

        /// <summary>
        /// Public and not guarded by a catch. It needs a CAF document because its first step
        /// queries _cafXml. Unlike the checkout check, it does not test N2 feasibility.
        /// </summary>
        public DeviceAction GetRemotePackageRequirements(ushort macAddress, uint? deviceInstanceNumber, FcBusCommunicationIdentifierSet communicationType)
        {
            var details = string.Empty;
            NeccessityType neccessity = NeccessityType.Unknown;

            // It always evaluates against the root controller object, whatever device's MAC
            // address is passed in.
            var comparingNode = _cafXml.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(CafFile.RootObjectRef), _nsmgr);
            var model = GetModel(comparingNode, BusType.FCBus);
            var majorCoProcessorVersion = CafDocumentUtil.GetPropertyValue<byte>(comparingNode,
                ClassAttr.IndexCofamilyType, _nsmgr);
            var minorCoProcessorVersion = CafDocumentUtil.GetPropertyValue<byte>(comparingNode,
                ClassAttr.IndexCoVersion, _nsmgr);


            var package = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(model, majorCoProcessorVersion, minorCoProcessorVersion);

            // Only a package whose field controller supports dynamic devices is passed to
            // DownloadRules, with the package's minimum version. Any other package is Unfeasible.
            if (package != null)
            {
                var provisioningCapability = package.DeviceData.FieldController.ProvisioningCapability;
                if (provisioningCapability.ProvisioningCapabilityValue ==
                    ProvisioningCapabilityValue.DynamicDevicesSupported)
                {
                    neccessity = _ruleSet.GetRemotePackageNecessity(_cafXml, null, provisioningCapability.MinimumVersion, macAddress,
                        deviceInstanceNumber, communicationType, out details);
                }
                else
                {
                    neccessity = NeccessityType.Unfeasible;
                    details = DetailString.GetString("FeatureUnavailable");
                }
            }
            else
            {
                // With no matching package the necessity stays Unknown, and the model is inserted
                // into the PackageNotFoundForModel format text.
                details = string.Format(DetailString.GetString("PackageNotFoundForModel"), model);
            }

            return new DeviceAction
            {
                Type = OperationType.TransferRemotePackageToDevice,
                Neccessity = neccessity,
                Details = details
            };
        }
    }
}
