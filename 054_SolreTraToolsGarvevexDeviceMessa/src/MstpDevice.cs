/*
 * Represents a device on a trunk by its MAC address and an optional router address, with or
 * without a supervisor and trunk number, which the base class holds. Instances are immutable. Each
 * With or As method builds a new MstpDevice that keeps whatever supervisor, trunk, MAC and router
 * the current one has, and returns this when nothing would change. A router address of 255 is
 * stored as no router, so the constructors, Parse and the With methods all treat that value the
 * same way. DeviceFragment writes the MAC and router in the form that Parse reads back.
 */
using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public class MstpDevice : RemoteFieldDevice
    {
        public uint MacAddress { get; }
        /// <summary>
        /// Null means the device has no router; see NormalizeRouterAddress.
        /// </summary>
        private readonly uint? _RouterAddress;
        public uint? RouterAddress { get => _RouterAddress; }

        /// <summary>
        /// This constructor and the other one without a supervisor pass nothing to the base class.
        /// The members below treat Supervisor == null as this case and keep it that way.
        /// </summary>
        public MstpDevice(uint macAddress)
        {
            MacAddress = macAddress;
            _RouterAddress = null;
        }

        public MstpDevice(GarvevexDevice supervisor, uint trunkNumber, uint macAddress) : base(supervisor, trunkNumber)
        {
            MacAddress = macAddress;
            _RouterAddress = null;
        }

        public MstpDevice(uint macAddress, uint routerAddress)
        {
            MacAddress = macAddress;
            _RouterAddress = NormalizeRouterAddress(routerAddress);
        }

        public MstpDevice(GarvevexDevice supervisor, uint trunkNumber, uint macAddress, uint routerAddress) : base(supervisor, trunkNumber)
        {
            MacAddress = macAddress;
            _RouterAddress = NormalizeRouterAddress(routerAddress);
        }

        public override RemoteFieldDevice WithSupervisor(GarvevexDevice supervisor, uint trunkNumber)
        {
            if (supervisor == null)
                throw new ArgumentNullException(nameof(supervisor));

            // Returns the same instance when the supervisor, compared with ==, and the trunk are
            // both unchanged.
            if (supervisor == Supervisor && trunkNumber == TrunkNumber)
                return this;

            // The router address is passed on only when one is present, so a device without a
            // router stays without one.
            return RouterAddress.HasValue
                ? new MstpDevice(supervisor, trunkNumber, MacAddress, RouterAddress.Value)
                : new MstpDevice(supervisor, trunkNumber, MacAddress);
        }

        public override RemoteFieldDevice WithoutSupervisor()
        {
            if (Supervisor == null)
                return this;

            return RouterAddress.HasValue
                ? new MstpDevice(MacAddress, RouterAddress.Value)
                : new MstpDevice(MacAddress);
        }

        public MstpDevice WithMacAddress(uint macAddress)
        {
            if (Supervisor == null)
                return RouterAddress.HasValue
                    ? new MstpDevice(macAddress, RouterAddress.Value)
                    : new MstpDevice(macAddress);

            return RouterAddress.HasValue
                ? new MstpDevice(Supervisor, TrunkNumber, macAddress, RouterAddress.Value)
                : new MstpDevice(Supervisor, TrunkNumber, macAddress);
        }

        /// <summary>
        /// Passing 255 gives a device with no router, because the constructors normalize that
        /// value.
        /// </summary>
        public MstpDevice WithRouterAddress(uint routerAddress)
        {
            if (Supervisor == null)
                return new MstpDevice(MacAddress, routerAddress);

            return new MstpDevice(Supervisor, TrunkNumber, MacAddress, routerAddress);
        }

        /// <summary>
        /// Turns a child into its router: MAC 12 with router 3 becomes MAC 3 with no router, and
        /// keeps the supervisor and trunk. A device without a router is already a root and is
        /// returned as it is.
        /// </summary>
        public MstpDevice AsRootDevice()
        {
            if (!RouterAddress.HasValue)
                return this;

            return Supervisor == null
                ? new MstpDevice(RouterAddress.Value)
                : new MstpDevice(Supervisor, TrunkNumber, RouterAddress.Value);
        }

        /// <summary>
        /// The inverse of AsRootDevice: on device 3, WithChildDevice(12) gives MAC 12 with router
        /// 3. Only one level of nesting is allowed, so a device that already has a router throws.
        /// </summary>
        public MstpDevice WithChildDevice(uint macAddress)
        {
            if (RouterAddress.HasValue)
                throw new InvalidOperationException("Cannot make a child of a child-device");

            return Supervisor == null
                ? new MstpDevice(macAddress, MacAddress)
                : new MstpDevice(Supervisor, TrunkNumber, macAddress, MacAddress);
        }

        public override string DeviceFragment
        {
            get
            {
                // Gives "12" for MAC 12 with no router and "12.3" for router 3.
                return String.Concat(
                    MacAddress,
                    RouterAddress.HasValue
                        ? String.Concat(".", RouterAddress)
                        : ""
                    );
            }
        }

        public override bool Equals(object obj)
        {
            var rf = obj as MstpDevice;
            // The MAC and router must match before the base-class comparison runs; GetHashCode
            // mixes the base hash with the same two values.
            if (rf != null && MacAddress == rf.MacAddress && RouterAddress == rf.RouterAddress)
                return BaseEquals(obj);

            return false;
        }

        public override int GetHashCode()
        {
            var hashCode = BaseHashCode() * 2059043324;
            hashCode = hashCode * -1521134295 + MacAddress.GetHashCode();
            hashCode = hashCode * -1521134295 + RouterAddress.GetHashCode();
            return hashCode;
        }

        public static MstpDevice Parse(string partialReference)
        {
            if (partialReference == null)
                throw new ArgumentNullException(nameof(partialReference));

            ExtractReferenceParts(partialReference,
                out GarvevexDevice supervisor,
                out uint trunkNumber,
                out string deviceString);

            // deviceString is the device part left after ExtractReferenceParts takes out any
            // supervisor and trunk. "12" and "12.3" are accepted; "12.3.4", "", negative or
            // non-numeric parts throw.
            var macRouter = deviceString.Split('.');

            if (macRouter.Length == 1
                && uint.TryParse(macRouter[0], out uint macAddress))
            {
                return supervisor == null
                    ? new MstpDevice(macAddress)
                    : new MstpDevice(supervisor, trunkNumber, macAddress);
            }
            else if (macRouter.Length == 2
                && uint.TryParse(macRouter[0], out macAddress)
                && uint.TryParse(macRouter[1], out var routerAddress))
            {
                // A parsed router of 255 goes through the constructor and is stored as no router,
                // so "12.255" gives the same fields as "12".
                return supervisor == null
                    ? new MstpDevice(macAddress, routerAddress)
                    : new MstpDevice(supervisor, trunkNumber, macAddress, routerAddress);
            }
            else
            {
                throw new ArgumentException("Incorrect device address format, must be [int] or [int].[int]");
            }
        }

        private static uint? NormalizeRouterAddress(uint routerAddress)
        {
            // 255 becomes null, the same state as a device built without a router address.
            if (routerAddress == 255)
                return null;
            else
                return routerAddress;
        }
    }
}
