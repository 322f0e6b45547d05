/*
 * Reads a field controller and its SAB child devices through a replaceable retrieval strategy,
 * caches what they report, compares their firmware and finds provisioning resources for them. An
 * instance is built either from a controller MAC address or, for an IP controller, from an
 * instance number. Most properties fill on first access and keep their value for the instance's
 * life. Three maps (device to MAC, jalberio to child-list, device to children) are filled together
 * by one read that also seeds the attribute cache used by GetAttributeData. Devices with children
 * get a status, those with status 0 get controller info, and those are compared against the
 * controller's firmware by major version.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    /// <summary>
    /// Caches are per instance and never cleared, so the retrieval strategy should be set before
    /// the first lazy property is read; a later change only affects values not yet filled.
    /// </summary>
    public class DeviceInfo
    {
        /// <summary>
        /// Router address passed with each controller-info request for the controller itself, on
        /// both the MAC and the IP path.
        /// </summary>
        private const ushort DefaultRouterMacAddress = 0x00FF;
        /// <summary>
        /// MAC address used to reach the controller when the instance was built from an IP instance
        /// number.
        /// </summary>
        private const ushort IpControllerMacAddress = 0x04;
        /// <summary>
        /// DMCS values up to and including this limit are all treated as one field-controller
        /// family; see NormalizeDmcsVersion.
        /// </summary>
        private const int LegacyFieldControllerDmcsMax = 64;
        private const int FieldControllerDeviceFamily = 65;
        /// <summary>
        /// Positions of the interface name and current protocol version inside the SABDI
        /// device-info struct read by GetProvisioningResources.
        /// </summary>
        private const int SabdiDeviceInfoInterfaceIndex = 11;
        private const int SabdiDeviceInfoCurrentVersionIndex = 12;
        // original constructor for FC devices
        public DeviceInfo(ushort macAddress)
        {
            // ipInstanceNumber stays 0 here; a MAC of 0 passed to this constructor would send
            // FcbControllerInfo down the IP path.
            fcbMacAddress = macAddress;
        }

        // constructor for IP devices
        public DeviceInfo(uint instanceNumber)
        {
            // fcbMacAddress stays 0, which FcbControllerInfo uses to recognize the IP path; every
            // other read still passes this 0 as the controller MAC.
            ipInstanceNumber = instanceNumber;
        }

        internal ushort FcbMacAddr { get { return fcbMacAddress; } }

        internal ControllerInfo FcbControllerInfo
        {
            get
            {
                if (fcbControllerInfo == null)
                {
                    // Example: built with instance 7 this calls GetControllerInfo(0x04, 0x00FF,
                    // 7); built with MAC 12 it calls GetControllerInfo(12, 0x00FF).
                    fcbControllerInfo = FcbMacAddr == 0 // this is true if FC is IP
                        ? DataRetrievalStrategy.GetControllerInfo(IpControllerMacAddress, DefaultRouterMacAddress, ipInstanceNumber)
                        : DataRetrievalStrategy.GetControllerInfo(FcbMacAddr, DefaultRouterMacAddress);
                }
                return fcbControllerInfo;
            }
        }

        internal ExtendedVersion FcbVersion
        {
            get
            {
                // Stays null when the controller reports no firmware version, so the check repeats
                // on each read; a value given through the setter is kept and parsing is skipped.
                if (fcbVersion == (ExtendedVersion)null && FcbControllerInfo.HasFirmwareVersion)
                {
                    fcbVersion = ExtendedVersion.Parse(FcbControllerInfo.FirmwareVersion);
                }
                return fcbVersion;
            }
            set { fcbVersion = value; }
        }

        public IDataRetrievalStrategy DataRetrievalStrategy
        {
            // Created on the first read if none was set; setting it later does not refresh values
            // already cached.
            get { return dataRetrievalStrategy ?? (dataRetrievalStrategy = new OnlineDataRetrievalStrategy()); }
            set { dataRetrievalStrategy = value; }
        }
        internal IEnumerable<GarvevexBACoid> SabDeviceBACoids
        {
            get
            {
                if (sabDeviceBACoids == null)
                {
                    // ToList makes the strategy be asked only once; GetSabProperties and
                    // GetProvisioningResources both enumerate this list.
                    sabDeviceBACoids = DataRetrievalStrategy.GetSabDeviceBACoids(FcbMacAddr).ToList();
                }
                return sabDeviceBACoids;
            }
        }
        /// <summary>
        /// This map and the next two are filled together by GetSabProperties; whichever is read
        /// first triggers the single read of SAB device properties.
        /// </summary>
        internal IDictionary<GarvevexBACoid, ushort> SabDeviceBACoidToMacAddr
        {
            get
            {
                if (sabDeviceBACoidsToMacAddrs == null)
                {
                    GetSabProperties();
                }
                return sabDeviceBACoidsToMacAddrs;
            }
        }
        internal IDictionary<GarvevexBACoid, GarvevexBACoid> SabJalberioBACoidToChildListBACoid
        {
            get
            {
                if (sabJalberioBACoidToChildListBACoid == null)
                {
                    GetSabProperties();
                }
                return sabJalberioBACoidToChildListBACoid;
            }
        }
        internal IDictionary<GarvevexBACoid, List<GarvevexBACoid>> SabDeviceBACoidToChildListJalberioBACoids
        {
            get
            {
                if (sabDeviceBACoidToChildListJalberioBACoids == null)
                {
                    GetSabProperties();
                }
                return sabDeviceBACoidToChildListJalberioBACoids;
            }
        }

        internal IEnumerable<GarvevexBACoid> SabDeviceBACoidsWithChildren
        {
            get
            {
                // Not cached: recomputed on each enumeration, keeping only devices whose child
                // list has at least one entry.
                foreach (var sabDeviceBACoidToChildListJalberioBACoid in SabDeviceBACoidToChildListJalberioBACoids)
                {
                    if (sabDeviceBACoidToChildListJalberioBACoid.Value.Any())
                    {
                        yield return sabDeviceBACoidToChildListJalberioBACoid.Key;
                    }
                }
            }
        }

        /// <summary>
        /// Set from outside; nothing here fills it, and SabMacAddrToPossibleIncompatibleBACoids
        /// needs it set before it is read.
        /// </summary>
        internal IDictionary<GarvevexBACoid, IEnumerable<GarvevexBACoid>>
            SabDeviceBACoidToPossibleIncompatibleBACoids { get; set; }

        internal IDictionary<ushort, IEnumerable<GarvevexBACoid>> SabMacAddrToPossibleIncompatibleBACoids
        {
            get
            {
                // Built anew on each read. Every device BACoid must have a MAC in
                // SabDeviceBACoidToMacAddr or the indexer throws, and two devices sharing a MAC
                // make ToDictionary throw.
                return SabDeviceBACoidToPossibleIncompatibleBACoids.ToDictionary(
                    possibleEntry => SabDeviceBACoidToMacAddr[possibleEntry.Key],
                    possibleEntry => possibleEntry.Value);
            }
        }

        internal IDictionary<ushort, ushort> SabMacAddrToDeviceStatus
        {
            get
            {
                if (sabMacAddressToDeviceStatus == null)
                {
                    // Only devices with children get a status, read via the controller's MAC; e.g.
                    // device MAC 5 under controller 12 calls GetSabDeviceStatus(5, 12).
                    sabMacAddressToDeviceStatus = SabDeviceBACoidsWithChildren.ToDictionary(
                        entry => SabDeviceBACoidToMacAddr[entry],
                        entry => DataRetrievalStrategy.GetSabDeviceStatus(SabDeviceBACoidToMacAddr[entry], FcbMacAddr));
                }
                return sabMacAddressToDeviceStatus;
            }
        }

        internal IDictionary<ushort, ControllerInfo> SabMacAddrToControllerInfo
        {
            get
            {
                if (sabMacAddressToControllerInfo == null)
                {
                    // Only a status of 0 leads to a controller-info read, so devices with any
                    // other status are absent here and from SabMacAddrsWithDifferentVersions.
                    sabMacAddressToControllerInfo =
                        SabMacAddrToDeviceStatus.Where(entry => entry.Value == 0)
                            .ToDictionary(entry => entry.Key,
                                entry => DataRetrievalStrategy.GetControllerInfo(entry.Key, FcbMacAddr));
                }
                return sabMacAddressToControllerInfo;
            }
        }

        internal IEnumerable<ushort> SabMacAddrsWithDifferentVersions
        {
            get
            {
                // The result is rebuilt on each read, but the controller infos behind it are
                // cached, so repeated reads compare the same data.
                return SabMacAddrToControllerInfo.Where(HasDifferentFirmwareVersions)
                        .Select(entry => entry.Key).ToList();
            }
        }
        private bool HasDifferentFirmwareVersions(KeyValuePair<ushort, ControllerInfo> sabMacAddrToControllerInfo)
        {
            // A null controller info counts as matching; a missing firmware version counts as
            // different; otherwise only the major parts are compared, so versions that differ
            // below the major part match.
            var hasDifferentFirmwareVersions = sabMacAddrToControllerInfo.Value != null &&
                                               (!sabMacAddrToControllerInfo.Value.HasFirmwareVersion ||
                                                !FcbVersion.Equals(
                                                    ExtendedVersion.Parse(
                                                        sabMacAddrToControllerInfo.Value.FirmwareVersion),
                                                    ExtendedVersion.CompareOption.MajorOnly));
            return hasDifferentFirmwareVersions;
        }

        internal IDictionary<Tuple<GarvevexBACoid, ushort>, object> GetAttributeData(IDictionary<GarvevexBACoid, IEnumerable<ushort>> jalberioBacoidAttributes)
        {
            // Get read requests for child list reference but return attributes
            // Grouping map for sab device jalberio bacoid to returned bacoids
            var returnedBACoidToJalberioBACoid = new Dictionary<GarvevexBACoid, GarvevexBACoid>();
            // Grouping map for returned bacoid to attributes to read
            var returnedBACoidToAttributes = new Dictionary<GarvevexBACoid, IEnumerable<ushort>>(jalberioBacoidAttributes.Count);
            // Each requested BACoid is mapped to the BACoid actually read, and its attribute list
            // is filed under that read BACoid.
            foreach (var jalberioBacoidAttribute in jalberioBacoidAttributes)
            {
                var returnedBACoid = jalberioBacoidAttribute.Key;
                // Requests against a SAB jalberio BACoid are sent to its child-list reference instead,
                // and results are renamed back to the requested BACoid below, so callers never see
                // the child-list BACoid.
                if (SabJalberioBACoidToChildListBACoid.ContainsKey(jalberioBacoidAttribute.Key))
                {
                    returnedBACoid = SabJalberioBACoidToChildListBACoid[jalberioBacoidAttribute.Key];
                }
                // Turns result keys back into the BACoids the caller asked for; a BACoid without a
                // child-list entry maps to itself.
                returnedBACoidToJalberioBACoid[returnedBACoid] = jalberioBacoidAttribute.Key;
                // Add throws on a duplicate key, so two requested jalberio BACoids that map to the same
                // child-list BACoid (or a jalberio BACoid equal to another's child-list BACoid) make
                // this method throw; the reverse map above just keeps the last one.
                returnedBACoidToAttributes.Add(returnedBACoid, jalberioBacoidAttribute.Value);
            }
            var needsReading = new Dictionary<GarvevexBACoid, List<ushort>>();
            var cachedResults = new Dictionary<Tuple<GarvevexBACoid, ushort>, object>();
            foreach (var returnedBACoidAttribute in returnedBACoidToAttributes)
            {
                foreach (var attribute in returnedBACoidAttribute.Value)
                {
                    var requestedReference = Tuple.Create(returnedBACoidAttribute.Key, attribute);
                    // Cache keys use the BACoid actually read (the child-list BACoid when
                    // redirected), while results use the requested BACoid.
                    if (bacoidToAttributeData.ContainsKey(requestedReference))
                    {
                        var jalberioBACoid = returnedBACoidToJalberioBACoid[returnedBACoidAttribute.Key];
                        // Add throws if the same attribute is listed twice for one BACoid and is
                        // already cached.
                        cachedResults.Add(Tuple.Create(jalberioBACoid, attribute), bacoidToAttributeData[requestedReference]);
                    }
                    else
                    {
                        // Grouped per read BACoid so all uncached attributes go out in one
                        // ReadAttrValues call.
                        needsReading.AddValue(returnedBACoidAttribute.Key, attribute);
                    }
                }
            }
            // Read everything that's not already cached and store the result for later retrieval.
            foreach (var attributeData in DataRetrievalStrategy.ReadAttrValues(FcbMacAddr, needsReading.ToDictionary(entry => entry.Key, entry => entry.Value.AsEnumerable())))
            {
                // Add throws if the strategy returns a key that is already cached, and the
                // reverse-map lookup below throws for a BACoid that was not requested.
                bacoidToAttributeData.Add(attributeData);
                var jalberioBACoid = returnedBACoidToJalberioBACoid[attributeData.Key.Item1];
                cachedResults.Add(Tuple.Create(jalberioBACoid, attributeData.Key.Item2), attributeData.Value);
            }
            // Holds cached and newly read values together, keyed by (requested BACoid, attribute).
            return cachedResults;
        }
        /// <summary>
        /// OBJECT_ID supplies each SAB device's MAC and DEVICE_INFO the model string matched in
        /// GetProvisioningResources; CHILD_LIST_REF is read with them for the child-list lookup.
        /// </summary>
        private static readonly IEnumerable<ushort> SabDeviceObjectProperties = new[] { (ushort)ClassAttr.OBJECT_ID, (ushort)ClassAttr.DEVICE_INFO, (ushort)ClassAttr.CHILD_LIST_REF };
        private static readonly IEnumerable<ushort> SabdiProperties = new[] { (ushort)ClassAttr.SABDI_DEVICE_INFO };

        private void GetSabProperties()
        {
            // Get properties of all the SAB devices
            var sabDevBACoidToProperties = SabDeviceBACoids.ToDictionary(bacoid => bacoid, bacoid => SabDeviceObjectProperties);
            // One read for all SAB devices; its results feed all three maps and then the attribute
            // cache, so later GetAttributeData calls for these attributes need no device access.
            var sabDevProperties = DataRetrievalStrategy.ReadAttrValues(FcbMacAddr, sabDevBACoidToProperties);
            // Filter the property collection to create a mapping of SAB device BACoid to MAC addresses
            sabDeviceBACoidsToMacAddrs = sabDevProperties.Where(IsMacAddress)
                .ToDictionary(entry => entry.Key.Item1, GetMacAddress);

            // children from either equipment or SAB devices
            var sabDeviceChildrenBACoids = DataRetrievalStrategy.GetSabDeviceBACoidToChildListBACoids(sabDevProperties);
            // Get actual children bacoids
            var sabChildToJalberioBACoidMap = DataRetrievalStrategy.GetSabChildListBACoidToJalberioBACoid(FcbMacAddr, sabDeviceChildrenBACoids);
            // Inverting the map needs unique jalberio BACoids; two child-list entries resolving to the
            // same jalberio BACoid throw ArgumentException.
            sabJalberioBACoidToChildListBACoid = sabChildToJalberioBACoidMap.ToDictionary(entry => entry.Value, entry => entry.Key);
            // Every child-list BACoid must be present in the map from
            // GetSabChildListBACoidToJalberioBACoid, or the indexer throws KeyNotFoundException.
            sabDeviceBACoidToChildListJalberioBACoids = sabDeviceChildrenBACoids.ToDictionary(entry => entry.Key,
                entry => entry.Value.Select(bacoid => sabChildToJalberioBACoidMap[bacoid]).ToList());

            // Pre-cache all property values that have already been read
            sabDevProperties.ForEach(bacoidToAttributeData.Add);
        }

        /// <summary>
        /// Collects, into one set, the resources matched by the device's DMCS family with the model
        /// strings of SAB devices that have child lists, plus those matched by each SABDI's
        /// interface and protocol version.
        /// </summary>
        public IEnumerable<DeviceResource> GetProvisioningResources()
        {
            try
            {
                var resources = new HashSet<DeviceResource>();
                // Get the device family
                var deviceObjectAttributes = DataRetrievalStrategy.ReadAttrValues(FcbMacAddr, DeviceObjectAttributeRequest);
                // The cast throws if the device returns a non-byte DMCS value, and the catch then
                // logs the error and passes it on.
                var deviceFamily = (byte?)deviceObjectAttributes[DmcsVersionReference];
                // Get all device object children (SAB nodes)
                var sabDevBACoidToProperties = SabDeviceBACoids.ToDictionary(bacoid => bacoid, bacoid => SabDeviceObjectProperties);
                // Read again here rather than taken from bacoidToAttributeData, and these results
                // are not added to that cache.
                var sabDevProperties = DataRetrievalStrategy.ReadAttrValues(FcbMacAddr, sabDevBACoidToProperties);
                var sabDeviceChildren = DataRetrievalStrategy.GetSabDeviceBACoidToChildListBACoids(sabDevProperties);
                // Only DEVICE_INFO values of devices present in the child-list map are used, each
                // cast to string as a product code; Distinct drops repeats before the lookup.
                var deviceInfoStrings = sabDevProperties.Where(keyValuePair =>
                        sabDeviceChildren.ContainsKey(keyValuePair.Key.Item1) &&
                        keyValuePair.Key.Item2 == (ushort)ClassAttr.DEVICE_INFO)
                    .Select(keyValuePair => (string)keyValuePair.Value);
                // deviceFamily is null when the device reports a null DMCS value, and is passed on
                // as null.
                resources.UnionWith(deviceInfoStrings.Distinct().SelectMany(modelName =>
                        CacheFactory.Instance.DeviceCache.GetPossibleResourcesByProductCode(modelName, deviceFamily),
                    (modelName, resource) => resource));
                // Get all device object children (SABDI nodes)
                var sabDiBACoids = DataRetrievalStrategy.GetSabdiBACoids(FcbMacAddr).ToList();
                // Skips the SABDI read when there are no SABDI nodes, so no empty request is sent.
                if (sabDiBACoids.Any())
                {
                    var sabDIBACoidToProperties = sabDiBACoids.ToDictionary(bacoid => bacoid, bacoid => SabdiProperties);
                    var sabdiProperties = DataRetrievalStrategy.ReadAttrValues(FcbMacAddr, sabDIBACoidToProperties);
                    foreach (var sabDiBACoid in sabDiBACoids)
                    {
                        var deviceInfoReference = new Tuple<GarvevexBACoid, ushort>(sabDiBACoid, (ushort)ClassAttr.SABDI_DEVICE_INFO);
                        // The SABDI info struct carries the interface name and current protocol
                        // version at fixed positions; a missing reference or wrong type throws, and
                        // the error is passed on.
                        var deviceInfoStruct = (GarvevexStruct)sabdiProperties[deviceInfoReference];
                        // Add all matching SABDI device resources
                        var deviceInterface = (string)deviceInfoStruct[SabdiDeviceInfoInterfaceIndex];
                        // Unboxed as ushort, then widened to long for the lookup; a boxed value of
                        // any other type makes the cast throw.
                        long sabdiDeviceProtocolCmdVersion = (ushort)deviceInfoStruct[SabdiDeviceInfoCurrentVersionIndex];
                        resources.UnionWith(CacheFactory.Instance.DeviceCache.GetExactGenericInterfaceResources(deviceInterface, sabdiDeviceProtocolCmdVersion));
                    }
                }

                // Returned as the HashSet, so a resource found by several lookups appears once
                // under DeviceResource's equality.
                return resources;
            }
            catch (Exception ex)
            {
                // Any failure is logged and passed on, so callers can tell an error from a
                // device that needs no resources.
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Could not determine resources needed for provisioning package due to exception: " + ex,
                    nameof(DeviceInfo), nameof(GetProvisioningResources));
                throw;
            }
        }

        private static bool IsMacAddress(KeyValuePair<Tuple<GarvevexBACoid, ushort>, object> entry)
        {
            // Every OBJECT_ID value is taken as a MAC address.
            return entry.Key.Item2 == (ushort)ClassAttr.OBJECT_ID;
        }
        private static ushort GetMacAddress(KeyValuePair<Tuple<GarvevexBACoid, ushort>, object> entry)
        {
            // Convert.ToUInt16 throws OverflowException for numbers outside 0 to 65535, which
            // stops GetSabProperties.
            return Convert.ToUInt16(entry.Value);
        }
        private static readonly GarvevexBACoid DeviceObjectBACoid = new GarvevexBACoid(ClassId.DEVICE, 4194303);
        /// <summary>
        /// Key of the DMCS value in the result of reading DeviceObjectAttributeRequest.
        /// </summary>
        private static readonly Tuple<GarvevexBACoid, ushort> DmcsVersionReference = new Tuple<GarvevexBACoid, ushort>(DeviceObjectBACoid, (ushort)ClassAttr.DMCS_VERSION);
        private static readonly Dictionary<GarvevexBACoid, IEnumerable<ushort>> DeviceObjectAttributeRequest = new Dictionary<GarvevexBACoid, IEnumerable<ushort>> { { DeviceObjectBACoid, new[] { (ushort)ClassAttr.DMCS_VERSION } } };
        /// <summary>
        /// Returns false when either value is missing, even if both are. Example: 12 and 64 both
        /// normalize to 65 and match; 66 and 30 give 66 and 65 and do not.
        /// </summary>
        public static bool IsSameDeviceFamily(int? dmcs1, int? dmcs2)
        {
            if (!dmcs1.HasValue || !dmcs2.HasValue)
            {
                return false;
            }
            return NormalizeDmcsVersion(dmcs1.Value) == NormalizeDmcsVersion(dmcs2.Value);
        }
        internal static int NormalizeDmcsVersion(int dmcs)
        {
            // Values up to 64, and 65 itself, all yield 65, so 65 and 40 count as one family;
            // values above 64 are kept as they are.
            return dmcs > LegacyFieldControllerDmcsMax
                ? dmcs
                : FieldControllerDeviceFamily;
        }

        /// <summary>
        /// Attribute values keyed by (read BACoid, attribute), filled by GetSabProperties and
        /// GetAttributeData; entries are never replaced or removed.
        /// </summary>
        readonly IDictionary<Tuple<GarvevexBACoid, ushort>, object> bacoidToAttributeData = new Dictionary<Tuple<GarvevexBACoid, ushort>, object>();

        /// <summary>
        /// 0 when built from an instance number; also passed as the parent controller address in
        /// SAB reads.
        /// </summary>
        readonly ushort fcbMacAddress;
        /// <summary>
        /// 0 when built from a MAC address; only used on the IP path of FcbControllerInfo.
        /// </summary>
        readonly uint ipInstanceNumber;
        ExtendedVersion fcbVersion;
        ControllerInfo fcbControllerInfo;
        private IEnumerable<GarvevexBACoid> sabDeviceBACoids;
        private IDataRetrievalStrategy dataRetrievalStrategy;
        private IDictionary<GarvevexBACoid, ushort> sabDeviceBACoidsToMacAddrs;
        private IDictionary<GarvevexBACoid, GarvevexBACoid> sabJalberioBACoidToChildListBACoid;
        private IDictionary<GarvevexBACoid, List<GarvevexBACoid>> sabDeviceBACoidToChildListJalberioBACoids;
        /// <summary>
        /// Keyed by SAB MAC; a status value of 0 is what admits a device to controller-info reads.
        /// </summary>
        private IDictionary<ushort, ushort> sabMacAddressToDeviceStatus;
        private IDictionary<ushort, ControllerInfo> sabMacAddressToControllerInfo;

    }
}
