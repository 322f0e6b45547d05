using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.DataTypes;
using Convert = SolreTra.Tools.Garvevex.DataTypes.Convert;

namespace SolreTra.Tools.Garvevex.DeviceMessaging {
    /// <summary>
    /// Represents a data object read to or from a sub-ordinate device exposed through a supervising device as a local
    /// reference property.
    /// </summary>
    public class SubordinateDeviceStatus : IEquatable<SubordinateDeviceStatus> {
        /// <summary>
        /// The list needs at least 11 entries: indexes 0 to 7 and 10 are read, 8 and 9 are skipped.
        /// </summary>
        public SubordinateDeviceStatus(AbstractDevice parent, List list) {
            Parent = parent ?? throw new ArgumentNullException(nameof(parent));

            if (list == null) {
                throw new ArgumentNullException(nameof(list));
            }

            // Any failure, such as a short list or a failed conversion, is rethrown as
            // ArgumentException with the original as inner. A null parent or list throws before
            // this block and is not wrapped.
            try {
                NetworkNumber = Convert.ChangeType<uint>(list[0]);
                MacAddress = Convert.ChangeType<uint>(list[1]);

                // When entry 2 is not a BACoid, Eiom stays unset rather than failing.
                if (list[2] is BACoid eiom) {
                    Eiom = eiom;
                }

                ModelName = list[3].ToString();

                // Keeps only the member value and re-tags it under the JalberioSystemStatus set. A
                // non-enum entry leaves the status empty, so RawJalberioSystemStatus will throw.
                if (list[4] is EnumMember jalberioSystemStatus) {
                    _RawJalberioSystemStatus = new EnumMember(EnumSetId.JalberioSystemStatus, ((EnumMember)list[4]).Member);
                }

                ProvisionType = Convert.ChangeType<TransferToDeviceType>(list[5]);
                ProvisionerState = Convert.ChangeType<SubordinateDeviceProvisionerState>(list[6]);

                // Re-tagged the same way under the background transfer set; otherwise it stays
                // null.
                if (list[7] is EnumMember batctr) {
                    RawBackgroundTransferStatus = new EnumMember(EnumSetId.BackgroundAutoTransferControlStatuses, batctr.Member);
                }

                // NoValue and Null both mean no progress and leave the value null.
                if (list[10].Type != DataType.NoValue && list[10].Type != DataType.Null) {
                    ProvisioningProgress = Convert.ChangeType<int>(list[10]);
                }
            } catch (Exception ex) {
                throw new ArgumentException("The data in the provided list did not conform to expected data to convey a device status", nameof(list), ex);
            }
        }

        /// <summary>
        /// Skips the public constructor's null checks and sets no system status, so SystemStatus
        /// throws until one is assigned.
        /// </summary>
        internal SubordinateDeviceStatus(AbstractDevice parent, BACoid eiom, string modelName) {
            Parent = parent;
            Eiom = eiom;
            ModelName = modelName;
        }

        /// <summary>
        /// Gets the parent device that provided the data.
        /// </summary>
        public AbstractDevice Parent { get; internal set; }

        /// <summary>
        /// Gets the sub-ordinate device's network number.
        /// </summary>
        public uint NetworkNumber { get; internal set; }

        /// <summary>
        /// Gets the sub-ordinate device's EIOM.
        /// </summary>
        public BACoid Eiom { get; internal set; }

        /// <summary>
        /// Gets the sub-ordinate device's MAC address.
        /// </summary>
        public uint MacAddress { get; internal set; }

        /// <summary>
        /// Gets the model name of the sub-ordinate device.
        /// </summary>
        public string ModelName { get; internal set; }

        /// <summary>
        /// Gets the <see cref="JalberioSystemStatus"/> of the device.
        /// </summary>
        /// <value>
        /// The system status of the device.
        /// </value>
        public JalberioSystemStatus SystemStatus => RawJalberioSystemStatus.ToJalberioSystemStatus();

        /// <summary>
        /// Gets the <see cref="JalberioSystemStatus"/> of the device as read from the device.
        /// </summary>
        /// <value>
        /// The system status of the device.
        /// </value>
        /// <exception cref="System.InvalidOperationException">If there is no system status value set.</exception>
        public EnumMember RawJalberioSystemStatus {
            // Throws instead of returning a default, so SystemStatus and ToString also throw when
            // no status was read.
            get => _RawJalberioSystemStatus ?? throw new InvalidOperationException($"No System Status was available for MAC Address {MacAddress}");
            internal set => _RawJalberioSystemStatus = value;
        }

        /// <summary>
        /// Reads the field directly, so it never throws; check it before SystemStatus.
        /// </summary>
        [Obsolete("This property is temporary. In future revisions, RawJalberioSystemStatus will become nullable")]
        public bool HasSystemStatus => _RawJalberioSystemStatus != null;

        /// <summary>
        /// Gets the device provisioning type.
        /// </summary>
        public TransferToDeviceType ProvisionType { get; internal set; }

        public SubordinateDeviceProvisionerState ProvisionerState { get; internal set; }

        public EnumMember? RawBackgroundTransferStatus { get; internal set; }

        public int? ProvisioningProgress { get; internal set; }

        private EnumMember? _RawJalberioSystemStatus;

        public override bool Equals(object obj) {
            return Equals(obj as SubordinateDeviceStatus);
        }

        /// <summary>
        /// Compares the status field rather than the throwing getter, so statuses without a system
        /// status can be compared.
        /// </summary>
        public bool Equals(SubordinateDeviceStatus other) {
            return other != null &&
                   EqualityComparer<AbstractDevice>.Default.Equals(Parent, other.Parent) &&
                   NetworkNumber == other.NetworkNumber &&
                   EqualityComparer<BACoid>.Default.Equals(Eiom, other.Eiom) &&
                   MacAddress == other.MacAddress &&
                   ModelName == other.ModelName &&
                   EqualityComparer<EnumMember?>.Default.Equals(_RawJalberioSystemStatus, other._RawJalberioSystemStatus) &&
                   ProvisionType.Equals(other.ProvisionType) &&
                   ProvisionerState == other.ProvisionerState &&
                   EqualityComparer<EnumMember?>.Default.Equals(RawBackgroundTransferStatus, other.RawBackgroundTransferStatus) &&
                   ProvisioningProgress == other.ProvisioningProgress;
        }

        /// <summary>
        /// Covers the same fields as Equals. The members have internal setters, so changing one
        /// while the object is a hashed key breaks lookups.
        /// </summary>
        public override int GetHashCode() {
            var hashCode = 136683177;
            hashCode = hashCode * -1521134295 + EqualityComparer<AbstractDevice>.Default.GetHashCode(Parent);
            hashCode = hashCode * -1521134295 + NetworkNumber.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<BACoid>.Default.GetHashCode(Eiom);
            hashCode = hashCode * -1521134295 + MacAddress.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(ModelName);
            hashCode = hashCode * -1521134295 + EqualityComparer<EnumMember?>.Default.GetHashCode(_RawJalberioSystemStatus);
            hashCode = hashCode * -1521134295 + ProvisionType.GetHashCode();
            hashCode = hashCode * -1521134295 + ProvisionerState.GetHashCode();
            hashCode = hashCode * -1521134295 + RawBackgroundTransferStatus.GetHashCode();
            hashCode = hashCode * -1521134295 + ProvisioningProgress.GetHashCode();
            return hashCode;
        }

        public override string ToString() {
            // Throws InvalidOperationException when no system status is set.
            return $"SABusProvisionerStatus:({Parent}:{MacAddress}:{ModelName}:{SystemStatus}...)";
        }
    }
}
