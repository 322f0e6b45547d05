using SolreTra.Tools.Garvevex.DataTypes;
using System;
using Boolean = System.Boolean;
using String = System.String;
using System.Net;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// Collection of information members of a controller result from a provided device prefix.
    /// </summary>
    public class DeviceDiscoveryResult : IEquatable<DeviceDiscoveryResult>
    {
        /// <summary>
        /// Both fields stay null when the parameterless constructor is used. The As methods then
        /// build connections without a supervisor or trunk.
        /// </summary>
        private readonly GarvevexDevice _supervisor;
        /// <summary>
        /// Null means no trunk number was given. Equals treats this as distinct from trunk 0.
        /// </summary>
        private readonly UInt32? _trunkNumber;

        /// <summary>
        /// Construct an empty object.
        /// </summary>
        public DeviceDiscoveryResult() { }
        /// <summary>
        /// Construct a new object wrapping a remote field device response item.
        /// </summary>
        /// <param name="supervisor">System to return devices as.</param>
        /// <param name="trunkNumber">Network number the item was received from.</param>
        public DeviceDiscoveryResult(GarvevexDevice supervisor, UInt32? trunkNumber)
        {
            _supervisor = supervisor;
            _trunkNumber = trunkNumber;
        }

        /// <summary>
        /// Controller's configured device name.
        /// </summary>
        public String? DeviceObjectName { get; set; }
        /// <summary>
        /// Controller's configured child system name.
        /// </summary>
        public String? ControlSystemObjectName { get; set; }
        /// <summary>
        /// Controller's serial communication network number.
        /// </summary>
        public UInt32 MstpMacAddress { get; set; }
        /// <summary>
        /// Controller's fixed IPC network number.
        /// </summary>
        public UInt32 BACnetNetworkNumber { get; set; }
        /// <summary>
        /// Controller's fixed IPC device identifier number.
        /// </summary>
        public BACoid BACoid { get; set; } = new BACoid(ClassId.Device, 4194303);
        /// <summary>
        /// Controller's product model number.
        /// </summary>
        public UInt32? FieldControllerModel { get; set; }
        /// <summary>
        /// Controller's raw system status code.
        /// </summary>
        public UInt32? JalberioSystemStatus { get; set; }
        /// <summary>
        /// Controller's radio network number.
        /// </summary>
        public String? WirelessMacAddress { get; set; }
        /// <summary>
        /// Controller's presentation name.
        /// </summary>
        public String? DisplayName { get; set; }
        /// <summary>
        /// Controller's instance from a BACoid.
        /// </summary>
        public UInt32 BACnetInstanceNumber => (UInt32)BACoid.Instance;
        /// <summary>
        /// Controller's IPC internal system number.
        /// </summary>
        public UInt32? ControllerNumber { get; set; }
        /// <summary>
        /// Controller's configured automatic IPC network number setting.
        /// </summary>
        public Boolean? DhcpEnabled { get; set; }
        /// <summary>
        /// Controller's configured network presentation name.
        /// </summary>
        public String? ComputerName { get; set; }
        /// <summary>
        /// Contoller's assigned or configured static IPC address.
        /// </summary>
        public IPAddress? IpAddress { get; set; }
        /// <summary>
        /// Contoller's product model name.
        /// </summary>
        public String? ModelName { get; set; }
#pragma warning disable CS0612 // Type or member is obsolete
        /// <summary>
        /// Controller's configured network filter property.
        /// </summary>
        [Obsolete]
        public UInt32? IpCommunicationMode { get; set; }
#pragma warning restore CS0612 // Type or member is obsolete
        /// <summary>
        /// Controller service provider primary connection hub URI.
        /// </summary>
        public String? SecureConnectPrimaryHubUri { get; set; }
        /// <summary>
        /// Controller service provider failover connection hub URI.
        /// </summary>
        public String? SecureConnectFailoverHubUri { get; set; }
        /// <summary>
        /// Controller service provider branded remote access URI.
        /// </summary>
        public String? SecureConnectNodeUri { get; set; }
        /// <summary>
        /// Collection of box object identifiers for double-stack IPC controller risers.
        /// </summary>
        public IEnumerable<BACoid> BoxFlowObjects { get; set; } = new List<BACoid>();

        /// <summary>
        /// Instantiate a new MSTP device connection wrapping the results of a Who-Is query.
        /// </summary>
        /// <returns>The newly created MSTP device connection with the provided configuration.</returns>
        public MstpDevice AsMstpDevice()
        {
            // A connection routed through a supervisor needs both a supervisor and a trunk number.
            // If either is missing, the connection is built from the MAC address alone.
            if ((_supervisor != null) && _trunkNumber.HasValue)
            {
                // Value is read only after HasValue was checked, so this cannot throw for a
                // missing trunk.
                return new MstpDevice(_supervisor, _trunkNumber.Value, MstpMacAddress);
            }
            // Reached for results from the parameterless constructor, or when only one of
            // supervisor and trunk was supplied.
            return new MstpDevice(MstpMacAddress);
        }

        /// <summary>
        /// Instantiate a new BACnet IPC device connection wrapping the results of a Who-Is query.
        /// </summary>
        /// <returns>The newly created BACnet IPC device connection with the provided configuration.</returns>
        public BACnetDevice AsBACnetDevice()
        {
            // Same rule as AsMstpDevice, keyed by the instance number instead of the MAC address.
            if ((_supervisor != null) && _trunkNumber.HasValue)
            {
                // BACnetInstanceNumber is cast from BACoid.Instance to UInt32 on every read, so it
                // follows any later change to BACoid.
                return new BACnetDevice(_supervisor, _trunkNumber.Value, BACnetInstanceNumber);
            }
            return new BACnetDevice(BACnetInstanceNumber);
        }

        /// <summary>
        /// Predefined Equals implementation
        /// </summary>
        /// <param name="obj">Device data to compare against</param>
        /// <returns>True if this object matches <paramref name="obj"/>, otherwise false</returns>
        public override Boolean Equals(Object? obj)
        {
            return Equals(obj as DeviceDiscoveryResult);
        }

        /// <summary>
        /// Predefined Equals implementation
        /// </summary>
        /// <param name="other">Device data to compare against</param>
        /// <returns>True if this object matches <paramref name="other"/>, otherwise false</returns>
        public Boolean Equals(DeviceDiscoveryResult? other)
        {
            // The supervisor and trunk number take part, so identical device data found through
            // different supervisors or trunks is not equal. BoxFlowObjects must match element by
            // element in the same order.
            return other != null
                && DeviceObjectName == other.DeviceObjectName
                && ControlSystemObjectName == other.ControlSystemObjectName
                && MstpMacAddress == other.MstpMacAddress
                && BACnetNetworkNumber == other.BACnetNetworkNumber
                && FieldControllerModel == other.FieldControllerModel
                && JalberioSystemStatus == other.JalberioSystemStatus
                && BoxFlowObjects.SequenceEqual(other.BoxFlowObjects)
                && WirelessMacAddress == other.WirelessMacAddress
                && DisplayName == other.DisplayName
                && EqualityComparer<BACoid>.Default.Equals(BACoid, other.BACoid)
                && BACnetInstanceNumber == other.BACnetInstanceNumber
                && ControllerNumber == other.ControllerNumber
                && DhcpEnabled == other.DhcpEnabled
                && ComputerName == other.ComputerName
                && EqualityComparer<IPAddress?>.Default.Equals(IpAddress, other.IpAddress)
                && IpCommunicationMode == other.IpCommunicationMode
                && ModelName == other.ModelName
                && SecureConnectPrimaryHubUri == other.SecureConnectPrimaryHubUri
                && SecureConnectFailoverHubUri == other.SecureConnectFailoverHubUri
                && SecureConnectNodeUri == other.SecureConnectNodeUri
                && EqualityComparer<GarvevexDevice>.Default.Equals(_supervisor, other._supervisor)
                && _trunkNumber == other._trunkNumber;
        }

        /// <summary>
        /// Predefined GetHashCode implementation
        /// </summary>
        /// <returns></returns>
        public override Int32 GetHashCode()
        {
            // Same multiply-and-add pattern as ControllerInformation. Every field hashed here is
            // also compared in Equals, which keeps equal objects hashing equal.
            Int32 result = -338965680;
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(DeviceObjectName);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(ControlSystemObjectName);
            result = result * -1521134295 + MstpMacAddress.GetHashCode();
            result = result * -1521134295 + BACnetNetworkNumber.GetHashCode();
            result = result * -1521134295 + FieldControllerModel.GetHashCode();
            result = result * -1521134295 + JalberioSystemStatus.GetHashCode();
            // Box flow object hashes are summed without the multiplier, so their order does not
            // change the hash: [A, B] and [B, A] give the same value. Equals still treats those
            // two as different, which only costs a collision. An empty collection adds nothing.
            foreach (BACoid wrFo in BoxFlowObjects)
            {
                result += wrFo.GetHashCode();
            }
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(WirelessMacAddress);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(DisplayName);
            result = result * -1521134295 + EqualityComparer<BACoid>.Default.GetHashCode(BACoid);
            result = result * -1521134295 + BACnetInstanceNumber.GetHashCode();
            result = result * -1521134295 + ControllerNumber.GetHashCode();
            result = result * -1521134295 + DhcpEnabled.GetHashCode();
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(ComputerName);
            result = result * -1521134295 + EqualityComparer<IPAddress?>.Default.GetHashCode(IpAddress);
            result = result * -1521134295 + IpCommunicationMode.GetHashCode();
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(ModelName);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(SecureConnectPrimaryHubUri);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(SecureConnectFailoverHubUri);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(SecureConnectNodeUri);
            // The default comparer returns 0 for a null supervisor, so results from the
            // parameterless constructor can still be hashed.
            result = result * -1521134295 + EqualityComparer<GarvevexDevice>.Default.GetHashCode(_supervisor);
            // A null trunk hashes to 0, the same as trunk 0, while Equals keeps them apart.
            result = result * -1521134295 + _trunkNumber.GetHashCode();
            return result;
        }
    }
}
