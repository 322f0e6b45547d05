namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;

    /// <summary>
    /// A device accessed using Fastpath, and thus parseable from fastpath's internal reference format
    /// </summary>
    public class BACnetDevice : RemoteFieldDevice
    {
        /// <summary>
        /// The BACnet Instance number. Conceptually corresponding to an IP address.
        /// </summary>
        public uint InstanceNumber { get; }

        /// <summary>
        /// The constructor.
        /// </summary>
        /// <param name="instanceNumber">The BACnet instance number of this device</param>
        public BACnetDevice(uint instanceNumber)
        {
            // A device built this way has no supervisor, so its reference carries only the "i."
            // fragment.
            this.InstanceNumber = instanceNumber;
        }

        /// <summary>
        /// The constructor.
        /// </summary>
        /// <param name="supervisor">The Garvevex device through which this object's supervisor is accessible.</param>
        /// <param name="trunkNumber">The trunk number of this object's supervisor.</param>
        /// <param name="instanceNumber">The BIC instance number.</param>
        public BACnetDevice(GarvevexDevice supervisor, uint trunkNumber, uint instanceNumber) : base(supervisor, trunkNumber)
        {
            // Supervisor and trunk number are kept by the base class; only the instance number is
            // stored here.
            this.InstanceNumber = instanceNumber;
        }

        /// <summary>
        /// The constructor.
        /// </summary>
        /// <param name="supervisor">The Garvevex device through which this object's supervisor is accessible.</param>
        /// <param name="instanceNumber">The BIC instance number.</param>
        /// <remarks>Expects the device to be directly connected to the supervisor</remarks>
        public BACnetDevice(GarvevexDevice supervisor, uint instanceNumber) : this(supervisor, 0, instanceNumber) { }

        /// <summary>
        /// Create a device referencing a Garvevex virtual device.
        /// </summary>
        /// <param name="supervisor">The Garvevex device to serve as a supervisor to the remote device</param>
        /// <param name="instanceNumber">The BIC instance number.</param>
        /// <returns>A BACnetDevice referencing the given instance number as a Garvevex virtual device</returns>
        public static BACnetDevice MakeGarvevexVirtualDevice(GarvevexDevice supervisor, uint instanceNumber)
        {
            // Trunk 250 is the fixed trunk used for every virtual device made through this
            // factory.
            return new BACnetDevice(supervisor, 250, instanceNumber);
        }

        /// <summary>
        /// Parse a BACnet device from its fastpath reference.
        /// </summary>
        /// <param name="partialReference">A fastpath-formatted reference to the device.</param>
        /// <exception cref="System.ArgumentNullException">If the partialReference is null</exception>
        /// <exception cref="System.ArgumentException">If the device address is not structured correctly</exception>
        public static BACnetDevice Parse(String partialReference)
        {
            if (partialReference == null)
            {
                // Checked before splitting, so a null reference fails here rather than inside
                // ExtractReferenceParts.
                throw new ArgumentNullException("partialReference");
            }
            GarvevexDevice device; UInt32 trunkNumber; String deviceAddress;
            // Splits off the supervisor and trunk; device comes back null when the reference names
            // no supervisor.
            RemoteFieldDevice.ExtractReferenceParts(partialReference, out device, out trunkNumber, out deviceAddress);
            UInt32 instanceNumber;
            // The address must be "i." followed by a value that fits UInt32, for example "i.1201"
            // gives 1201; "i.-5", "i." or "x.1201" are rejected.
            if (!deviceAddress.StartsWith("i.") || !UInt32.TryParse(deviceAddress.Substring("i.".Length), out instanceNumber))
            {
                throw new ArgumentException("Incorrect device address format, must be i.[int]");
            }
            // No supervisor means the trunk number is ignored and a bare device is returned.
            if (device == null)
            {
                return new BACnetDevice(instanceNumber);
            }
            else
            {
                return new BACnetDevice(device, trunkNumber, instanceNumber);
            }
        }

        /// <summary>
        /// Create a device with the same network details as this one, but for a different instance number.
        /// </summary>
        /// <returns>A device referring to the same network</returns>
        /// <param name="instanceNumber">The new instance number.</param>
        /// <remarks>This does not affect the Supervisor or TrunkNumber</remarks>
        public virtual BACnetDevice WithInstanceNumber(uint instanceNumber)
        {
            // Keeps a bare device bare rather than attaching a null supervisor.
            if (this.Supervisor == null)
            {
                return new BACnetDevice(instanceNumber);
            }
            return new BACnetDevice(this.Supervisor, this.TrunkNumber, instanceNumber);
        }

        /// <summary>
        /// Produces the same "i.N" form that Parse accepts, so a fragment round-trips.
        /// </summary>
        public override string DeviceFragment => "i." + this.InstanceNumber;

        public override RemoteFieldDevice WithSupervisor(GarvevexDevice supervisor, uint trunkNumber)
        {
            // A null supervisor is refused; use WithoutSupervisor to drop one.
            if (supervisor == null) throw new ArgumentNullException("supervisor");
            // Returns the same instance when nothing changes, so callers can compare by reference
            // to spot a no-op.
            if (supervisor == this.Supervisor && trunkNumber == this.TrunkNumber)
            {
                return this;
            }

            return new BACnetDevice(supervisor, trunkNumber, InstanceNumber);
        }

        /// <summary>
        /// Create a device with the same instance number as this one, but expected to be directly connected to the given managing Garvevex device
        /// </summary>
        /// <param name="supervisor">The new supervisor for the remote device</param>
        /// <remarks>If a supervisor is already given, replaces it with the new one and clears the trunk number</remarks>
        public BACnetDevice WithSupervisor(GarvevexDevice supervisor)
        {
            // The cast holds because the override above always returns a BACnetDevice.
            return (BACnetDevice) this.WithSupervisor(supervisor, 0);
        }

        public override RemoteFieldDevice WithoutSupervisor()
        {
            // Already bare, so the same instance is returned instead of a copy.
            if (this.Supervisor == null)
            {
                return this;
            }

            return new BACnetDevice(this.InstanceNumber);
        }

        public override bool Equals(object obj)
        {
            // Only another BACnetDevice can be equal; other RemoteFieldDevice kinds with the same
            // base fields are not.
            if (!(obj is BACnetDevice other)) return false;
            return this.InstanceNumber == other.InstanceNumber && this.BaseEquals(obj);
        }

        public override int GetHashCode()
        {
            // Mixes the base hash with the instance number so that devices equal under Equals hash
            // alike.
            return -1914700958 * this.BaseHashCode() * -1521134295 + this.InstanceNumber.GetHashCode();
        }
    }
}
