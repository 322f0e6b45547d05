#nullable enable warnings

using SolreTra.Tools.Garvevex.DataTypes;
using System;
using Boolean = System.Boolean;
using String = System.String;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// Collection of information members of a controller queried off a field controller.
    /// </summary>
    public class ControllerInformation : IEquatable<ControllerInformation>
    {
        /// <summary>
        /// Construct a new object wrapping a remote field device.
        /// </summary>
        /// <param name="device">Field controller device to wrap.</param>
        /// <param name="modelName">Product model name returned from the remote device.</param>
        public ControllerInformation(RemoteFieldDevice device, String modelName)
        {
            // Device is required. modelName is not checked and may be null, which leaves ModelName
            // unset.
            Device = device ?? throw new ArgumentNullException(nameof(device));
            ModelName = modelName;
        }

        /// <summary>
        /// Construct a new object wrapping a remote field device.
        /// </summary>
        /// <param name="device">Field controller device to wrap.</param>
        /// <param name="rawSystemStatus">Raw controller status code returned from the remote device.</param>
        public ControllerInformation(RemoteFieldDevice device, EnumMember rawSystemStatus)
        {
            // Device is required here too. Only the raw status is stored. SystemStatus is
            // converted from it on each read, so it stays null until a raw status is set.
            Device = device ?? throw new ArgumentNullException(nameof(device));
            RawJalberioSystemStatus = rawSystemStatus;
        }

        /// <summary>
        /// Field controller device this information is from.
        /// </summary>
        public RemoteFieldDevice Device { get; }

        /// <summary>
        /// Controller system object name.
        /// </summary>
        public String? DeviceObjectName { get; set; }
        /// <summary>
        /// Controller system object description.
        /// </summary>
        public String? DeviceObjectDescription { get; set; }
        /// <summary>
        /// Controller product name.
        /// </summary>
        public String? ModelName { get; set; }
        /// <summary>
        /// Controller audited firmware data version number.
        /// </summary>
        public String? FirmwareVersion { get; set; }
        /// <summary>
        /// Controller fixed-boot data version number.
        /// </summary>
        public String? FixedBootVersion { get; set; }
        /// <summary>
        /// Controller startup code data version number.
        /// </summary>
        public String? StartupCodeVersion { get; set; }
        /// <summary>
        /// Controller designed child system name.
        /// Exclusive to IPC network interface controllers.
        /// </summary>
        public String? ApplicationSystemName { get; set; }
        /// <summary>
        /// Controller's static BACoid instance number.
        /// </summary>
        public BACoid BACoid { get; set; }
        /// <summary>
        /// Controller system status as one of <see cref="JalberioSystemStatus"/> values.
        /// </summary>
        public JalberioSystemStatus? SystemStatus => RawJalberioSystemStatus?.ToJalberioSystemStatus();
        /// <summary>
        /// Controller raw system status from the remote device.
        /// </summary>
        public EnumMember? RawJalberioSystemStatus { get; set; }
        /// <summary>
        /// Controller radio code version number.
        /// </summary>
        public String? RadioCodeVersion { get; set; }
        /// <summary>
        /// Controller system number.
        /// Exclusive to IPC network interface controllers.
        /// </summary>
        public UInt32? ControllerNumber { get; set; }
        /// <summary>
        /// Controller automatic firmware updater module version.
        /// Exclusive to IPC network interface controllers.
        /// </summary>
        public UInt32? AcsVersion { get; set; }
        /// <summary>
        /// Controller device management control system module version.
        /// Exclusive to IPC network interface controllers.
        /// </summary>
        public UInt32? DmcsVersion { get; set; }
        /// <summary>
        /// Controller designed function standard.
        /// Exclusive to IPC network interface controllers.
        /// </summary>
        public String? ApplicationStandardVersion { get; set; }
        /// <summary>
        /// Controller serial bus mode.
        /// </summary>
        public FieldControllerBusMode? BusMode { get; set; }
        /// <summary>
        /// Additional read properties that don't directly correspond to a controller information member.
        /// </summary>
        public ObjectDataContainer? AdditionalReadResult { get; set; }

        /// <summary>
        /// Predefined Equals implementation
        /// </summary>
        /// <param name="obj">Controller information data to compare against</param>
        /// <returns>True if this object matches <paramref name="obj"/>, otherwise false</returns>
        public override Boolean Equals(Object? obj)
        {
            return Equals(obj as ControllerInformation);
        }
        /// <summary>
        /// Predefined Equals implementation
        /// </summary>
        /// <param name="other">Controller information data to compare against</param>
        /// <returns>True if this object matches <paramref name="other"/>, otherwise false</returns>
        public Boolean Equals(ControllerInformation? other)
        {
            // Device is not compared, so information read from two different devices with the same
            // values counts as equal. AdditionalReadResult takes part here but not in GetHashCode.
            // Equal objects still hash equal, because a hash may ignore fields that Equals checks.
            return other != null
                && DeviceObjectName == other.DeviceObjectName
                && DeviceObjectDescription == other.DeviceObjectDescription
                && ModelName == other.ModelName
                && FirmwareVersion == other.FirmwareVersion
                && FixedBootVersion == other.FixedBootVersion
                && StartupCodeVersion == other.StartupCodeVersion
                && ApplicationSystemName == other.ApplicationSystemName
                && EqualityComparer<BACoid>.Default.Equals(BACoid, other.BACoid)
                && RawJalberioSystemStatus.Equals(other.RawJalberioSystemStatus)
                && RadioCodeVersion == other.RadioCodeVersion
                && ControllerNumber == other.ControllerNumber
                && AcsVersion == other.AcsVersion
                && DmcsVersion == other.DmcsVersion
                && ApplicationStandardVersion == other.ApplicationStandardVersion
                && BusMode == other.BusMode
                && EqualityComparer<ObjectDataContainer?>.Default.Equals(AdditionalReadResult, other.AdditionalReadResult);
        }
        /// <summary>
        /// Predefined GetHashCode implementation
        /// </summary>
        /// <returns></returns>
        public override Int32 GetHashCode()
        {
            // Each step multiplies the running value and adds one field's hash, so the order of
            // fields changes the result. The multiplications overflow and depend on unchecked
            // arithmetic, the C# default. Hashed fields must stay a subset of those compared in
            // Equals, or equal objects could hash differently.
            Int32 result = -973861177;
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(DeviceObjectName);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(DeviceObjectDescription);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(ModelName);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(FirmwareVersion);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(FixedBootVersion);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(StartupCodeVersion);
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(ApplicationSystemName);
            result = result * -1521134295 + EqualityComparer<BACoid>.Default.GetHashCode(BACoid);
            result = result * -1521134295 + RawJalberioSystemStatus.GetHashCode();
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(RadioCodeVersion);
            // A null nullable value hashes to 0, the same as a stored 0. Equals still tells the
            // two apart, which only costs a collision.
            result = result * -1521134295 + ControllerNumber.GetHashCode();
            result = result * -1521134295 + AcsVersion.GetHashCode();
            result = result * -1521134295 + DmcsVersion.GetHashCode();
            result = result * -1521134295 + EqualityComparer<String?>.Default.GetHashCode(ApplicationStandardVersion);
            result = result * -1521134295 + BusMode.GetHashCode();
            return result;
        }
        /// <summary>
        /// Predefined ToString decorator
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            // Null members interpolate as empty text. For example, with no controller number the
            // result starts with "ControllerInfo:(:".
            return $"ControllerInfo:({ControllerNumber}:{BACoid}:{ModelName}:\"{DeviceObjectName}\":{AdditionalReadResult})";
        }
    }
}
