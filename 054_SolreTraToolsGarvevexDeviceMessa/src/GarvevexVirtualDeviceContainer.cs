/*
 * Pairs a local object reference with a virtual field device built from that object's Supervisor
 * and an instance number, and compares pairs by both values.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public class GarvevexVirtualDeviceContainer : IEquatable<GarvevexVirtualDeviceContainer>
    {
        public GarvevexVirtualDeviceContainer(GarvevexObjectReference localObject, uint instanceNumber)
        {
            // The null check runs first, so Supervisor is never read from a null reference on the
            // next line.
            Object = localObject ?? throw new ArgumentNullException(nameof(localObject));
            Device = BACnetDevice.MakeGarvevexVirtualDevice(localObject.Supervisor, instanceNumber);
        }

        public GarvevexObjectReference Object { get; }
        public RemoteFieldDevice Device { get; }

        public override bool Equals(object obj)
        {
            return Equals(obj as GarvevexVirtualDeviceContainer);
        }

        /// <summary>
        /// Equal only when both the object reference and the built device match; GetHashCode
        /// combines the same two members so equal containers hash alike.
        /// </summary>
        public bool Equals(GarvevexVirtualDeviceContainer other)
        {
            return other != null &&
                   EqualityComparer<GarvevexObjectReference>.Default.Equals(Object, other.Object) &&
                   EqualityComparer<RemoteFieldDevice>.Default.Equals(Device, other.Device);
        }

        public override int GetHashCode()
        {
            var hashCode = -1071933735;
            hashCode = hashCode * -1521134295 + EqualityComparer<GarvevexObjectReference>.Default.GetHashCode(Object);
            hashCode = hashCode * -1521134295 + EqualityComparer<RemoteFieldDevice>.Default.GetHashCode(Device);
            return hashCode;
        }
    }
}
