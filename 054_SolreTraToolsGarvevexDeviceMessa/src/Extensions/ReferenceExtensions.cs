/*
 * Builds Garvevex references. One turns a string into a reference through GarvevexReference.Parse.
 * The other picks the SA bus provisioner reference by device type: a remote field device is
 * addressed by class and instance, a Garvevex device by a path.
 */
using System;
using SolreTra.Tools.Garvevex.DataTypes;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Extensions
{
    public static class ReferenceExtensions
    {
        private const ClassId ProvisioningInterfaceClassId = (ClassId)888;

        public static GarvevexReference AsReference(this string referenceString)
        {
            return GarvevexReference.Parse(referenceString);
        }

        public static GarvevexReference MakeSABusProvisionerReference(this AbstractDevice device)
        {
            if (device == null)
            {
                throw new ArgumentNullException(nameof(device));
            }

            // This test runs before the GarvevexDevice test, so a device matching both types gets
            // the class-and-instance reference with instance 1.
            if (device is RemoteFieldDevice rfd)
            {
                return new RemoteFieldObjectReference(rfd, new BACoid(ProvisioningInterfaceClassId, 1));
            }
            
            if (device is GarvevexDevice mtd)
            {
                return new GarvevexObjectReference(mtd, "Local Hardware IO.SA Bus.SA-Bus Provisioner");
            }

            // Reached by any other AbstractDevice subtype; null was rejected above.
            throw new NotSupportedException($"Cannot make a reference to a {device.GetType()}");
        }

    }
}
