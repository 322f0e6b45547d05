using System;
using System.Globalization;
using SolreTra.Tools.Garvevex.Constants;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// Uniquely identifies an object on a BACnet device on the network.
    /// </summary>
    public class ExternalBACoidReference : Reference
    {
        /// <summary>
        /// Creates a reference containing the BACoid of a device on a network and the BACoid of an object on that device.
        /// </summary>
        /// <param name="device">The BACoid of the device on the network.</param>
        /// <param name="objectOnDevice">The BACoid of an object on the device.</param>
        public ExternalBACoidReference(BACoid device, BACoid objectOnDevice)
        {
            // Both identifiers are copied. Neither is checked to name a device or any particular
            // class.
            this.Device = device;
            this.Object = objectOnDevice;
        }

        /// <summary>
        /// The BACoid of the device on the network.
        /// </summary>
        public BACoid Device { get; private set; }

        /// <summary>
        /// The BACoid of the object on the device.
        /// </summary>
        public BACoid Object { get; private set; }

        /// <summary>
        /// The format of the reference.
        /// </summary>
        public override ReferenceFormat Format
        {
            get { return ReferenceFormat.ExternalBACoid; }
        }

        /// <summary>
        /// Determines if an object is an ExternalBACoidReference that is the same as this ExternalBACoidReference.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is an ExternalBACoidReference that is the same as this ExternalBACoidReference.</returns>
        public override bool Equals(object obj)
        {
            if (obj is null)
                return false;

            // Only ExternalBACoidReference instances can match. A BACoidReference to the same
            // object is never equal, because the device is part of the identity.
            var b = obj as ExternalBACoidReference;
            if (b is null)
                return false;

            // Both the device and the object must match.
            return (this == b) || (this.Device == b.Device && this.Object == b.Object);
        }

        /// <summary>
        /// Gets the hashcode for this reference.
        /// </summary>
        /// <returns>The hashcode for this reference.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                // Format, device and object are mixed in that order, so swapping device and object
                // usually gives a different hash.
                return ((((17 * 486187739) + this.Format.GetHashCode()) * 486187739 + this.Device.GetHashCode()) * 486187739 + this.Object.GetHashCode());
            }
        }

        /// <summary>
        /// A string representation of this reference.
        /// </summary>
        /// <returns>A string representation of this reference.</returns>
        public override string ToString()
        {
            // The object comes first, then the device: object 0:5 on device 8:100 prints as "0:5
            // on 8:100".
            return string.Format(CultureInfo.InvariantCulture, "{0} on {1}", this.Object.ToString(), this.Device.ToString());
        }

        /// <summary>
        /// Gets a value indicating whether two ExternalBACoidReferences are equal.
        /// </summary>
        /// <param name="a">A reference.</param>
        /// <param name="b">Another reference.</param>
        /// <returns>True, if the references are equal.  False, if otherwise.</returns>
        public static bool operator ==(ExternalBACoidReference a, ExternalBACoidReference b)
        {
            // The null checks avoid == on this type, which would call this operator again.
            if (object.ReferenceEquals(a, b)) return true;
            if (a is null || b is null) return false;

            return a.Device == b.Device && a.Object == b.Object;
        }

        /// <summary>
        /// Gets a value indicating whether two ExternalBACoidReferences are different.
        /// </summary>
        /// <param name="a">A reference.</param>
        /// <param name="b">Another reference.</param>
        /// <returns>True, if the references are different.  False, if otherwise.</returns>
        public static bool operator !=(ExternalBACoidReference a, ExternalBACoidReference b)
        {
            return !(a == b);
        }
    }
}
