using SolreTra.Tools.Garvevex.DataTypes;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;

namespace SolreTra.Tools.Garvevex.DeviceMessaging {
    /// <summary>
    /// Represents an abstract device that communicates on Mstp.
    /// </summary>
    public abstract class RemoteFieldDevice : AbstractDevice {
        /// <summary>
        /// Limits nothing by itself; the Split call below caps the count so colons inside the
        /// device fragment survive.
        /// </summary>
        private static readonly char[] ReferenceSeparator = new char[] { ':' };

        /// <summary>
        /// Every remote field device shares this one identifier; DeviceObject references are told
        /// apart by the device passed with it, not by instance.
        /// </summary>
        public static readonly BACoid DeviceBACoid = new BACoid(ClassId.DeviceObject, 4194303);

        /// <summary>
        /// Gets the GarvevexDevice that acts as the supervisor of this device.
        /// </summary>
        public GarvevexDevice Supervisor { get; private set; }

        /// <summary>
        /// Gets the MSTP network number.
        /// </summary>
        public uint TrunkNumber { get; private set; }

        /// <summary>
        /// Gets the unique device object reference that represents the device.
        /// </summary>
        public RemoteFieldObjectReference DeviceObject => LazyInitializer.EnsureInitialized(ref _DeviceObject, () => new RemoteFieldObjectReference(this, DeviceBACoid));

        /// <summary>
        /// Filled on first read of DeviceObject. Under a race the factory may run twice, but only
        /// one instance is stored.
        /// </summary>
        private RemoteFieldObjectReference _DeviceObject;

        /// <summary>
        /// Gets the textual representation of the device which is formatted MSTP-EIOM style.
        /// </summary>
        public override string DevicePrefix => ToString();

        public abstract string DeviceFragment { get; }

        /// <summary>
        /// Creates a new remote field device that is a duplicate of itself but has the provided supervising
        /// device.
        /// </summary>
        /// <param name="supervisor">The device supervising this device.</param>
        /// <param name="trunkNumber">The trunk number the device lives on via the supervisor device.</param>
        /// <returns>
        /// A duplicate of itself as defined by Object.MemberwiseClone().
        /// </returns>
        public abstract RemoteFieldDevice WithSupervisor(GarvevexDevice supervisor, uint trunkNumber);

        /// <summary>
        /// Creates a new remote field device that is a duplicate of itself without any supervising device.
        /// </summary>
        /// <returns>
        /// A duplicate of itself as defined by Object.MemberwiseClone().
        /// </returns>
        public abstract RemoteFieldDevice WithoutSupervisor();

        public abstract override bool Equals(object obj);

        public abstract override int GetHashCode();

        /// <summary>
        /// Gets the textual representation of the device which is formatted MSTP-EIOM style.
        /// </summary>
        /// <returns>The textual representation of the device.</returns>
        public override string ToString() => CreateReferenceBuilder().ToString();

        /// <summary>
        /// Leaves Supervisor null and defaults to trunk 1, so the reference starts with
        /// "/$MSTP:1:".
        /// </summary>
        protected RemoteFieldDevice() {
            TrunkNumber = 1;
        }

        /// <summary>
        /// Unlike the parameterless form, a supervised device must have a non-null supervisor.
        /// </summary>
        protected RemoteFieldDevice(GarvevexDevice supervisor, uint trunkNumber) {
            Supervisor = supervisor ?? throw new ArgumentNullException(nameof(supervisor));
            TrunkNumber = trunkNumber;
        }

        /// <summary>
        /// Creates the reference builder, which is the part of the fully qualified reference path that precedes 
        /// the object name and instance number.
        /// </summary>
        /// <returns>A StringBuilder containing the reference path.</returns>
        internal StringBuilder CreateReferenceBuilder() {
            // Produces "{supervisor}/$MSTP:{trunk}:{fragment}"; with no supervisor, trunk 2 and
            // fragment "X", the result is "/$MSTP:2:X".
            var sb = new StringBuilder();

            // With no supervisor the text begins with "/", which ExtractReferenceParts reads back
            // as a null supervisor.
            if (Supervisor != null) {
                sb.Append(Supervisor.ToString());
            }

            sb.Append("/$MSTP:");
            sb.Append(TrunkNumber);
            sb.Append(":");
            sb.Append(DeviceFragment);

            return sb;
        }

        /// <summary>
        /// Extracts the reference parts assuming the supervisor formatting, which is SUPERVISOR/$MSTP:{trunk}:{deviceinfo};
        /// </summary>
        /// <param name="partialReference">The partial reference.</param>
        /// <param name="supervisor">The supervisor.</param>
        /// <param name="trunkNumber">The trunk number.</param>
        /// <param name="finalFragment">The device fragment following the trunk number.</param>
        /// <exception cref="System.ArgumentException">
        /// Incorrect format, must be one of: [valid supervisor reference or nothing]/$MSTP:[int]:[valid device string]
        /// or
        /// Incorrect format, expected /$MSTP:trunk:deviceinfo
        /// or
        /// This might be a GarvevexDevice, try that instead.
        /// </exception>
        protected internal static void ExtractReferenceParts(string partialReference, out GarvevexDevice supervisor, out uint trunkNumber, out string finalFragment) {
            // Exactly one "/" is accepted; none, or more than one, falls through to the final
            // throw.
            if (partialReference.Contains("/")) {
                var parts = partialReference.Split('/');

                if (parts.Length == 2) {
                    if (!parts[1].StartsWith("$MSTP")) {
                        throw new ArgumentException("This might be a GarvevexDevice, try that instead.");
                    }                 

                    // The text before the slash is parsed as a supervisor only when it holds a
                    // colon. Otherwise, including when it is empty, supervisor is null.
                    if (parts[0].Contains(":")) {
                        supervisor = GarvevexDevice.Parse(parts[0]);
                    } else {
                        supervisor = null;
                    }

                    // A limit of 3 keeps further colons in the fragment: "$MSTP:1:a:b" gives trunk
                    // "1" and fragment "a:b".
                    var mstpParts = parts[1].Split(ReferenceSeparator, 3);

                    if (mstpParts.Length != 3) {
                        throw new ArgumentException("Incorrect format, expected /$MSTP:trunk:deviceinfo");
                    }

                    // A non-numeric or negative trunk throws FormatException or OverflowException
                    // here, not ArgumentException.
                    trunkNumber = uint.Parse(mstpParts[1]);
                    finalFragment = mstpParts[2];
                    return;
                }
            }

            throw new ArgumentException("Incorrect format, must be one of: [valid supervisor reference or nothing]/$MSTP:[int]:[valid device string]");
        }

        /// <summary>
        /// Parses the specified description and returns a fully initialized MS/TP device.
        /// </summary>
        /// <param name="partialReference">The description that is a partial reference.</param>
        /// <returns>A fully instantiated MS/TP device with a supervisor and trunk number and possibly instance.</returns>
        public static RemoteFieldDevice Parse(string partialReference) {
            // "i." anywhere in the text, the supervisor part included, selects the BACnet parser.
            if (partialReference.Contains("i.")) {
                return BACnetDevice.Parse(partialReference);
            }

            return MstpDevice.Parse(partialReference);
        }

        /// <summary>
        /// This accepts any RemoteFieldDevice, so derived Equals must compare the type and its own
        /// state.
        /// </summary>
        protected bool BaseEquals(object obj) {
            return obj is RemoteFieldDevice device &&
                   EqualityComparer<GarvevexDevice>.Default.Equals(Supervisor, device.Supervisor) &&
                   TrunkNumber == device.TrunkNumber;
        }

        protected int BaseHashCode() {
            // Hashes exactly the fields BaseEquals compares, so equal devices hash alike.
            var hashCode = -908711065;
            hashCode = hashCode * -1521134295 + EqualityComparer<GarvevexDevice>.Default.GetHashCode(Supervisor);
            hashCode = hashCode * -1521134295 + TrunkNumber.GetHashCode();
            return hashCode;
        }

        /// <summary>
        /// object.Equals returns true when both are null, false when one is, and otherwise calls
        /// the virtual Equals. Using == here would recurse.
        /// </summary>
        public static bool operator ==(RemoteFieldDevice left, RemoteFieldDevice right) {
            return Equals(left, right);
        }

        public static bool operator !=(RemoteFieldDevice left, RemoteFieldDevice right) {
            return !(left == right);
        }
    }
}
