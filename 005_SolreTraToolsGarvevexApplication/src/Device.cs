/*
 * Base class for hardware devices that wrap an underlying Object, with subclasses supplying that
 * object, the root flag, ports, points and model. Two devices are equal when they wrap the very
 * same Object instance, and hashing follows that rule. A readable identifier is taken from the
 * object's properties in a fixed fallback order and is used for display and for reporting a device
 * whose model is unknown.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public abstract class Device : IEquatable<Device>
    {
        /// <summary>
        /// Finds the port whose model matches on number, type and data type together, giving the
        /// default value when no port matches.
        /// </summary>
        public virtual HardwarePort GetPortFromModel(IOPortModel portModel)
        {
            return Ports
                .Where(p => p.PortModel.Number == portModel.Number && p.PortModel.Type == portModel.Type && p.PortModel.DataType == portModel.DataType)
                .FirstOrDefault();
        }


        /// <summary>
        /// Tries three properties in order and returns the first that exists and is not at its
        /// default value. The UID fallback is the string form of its value in upper case. Returns
        /// null when none is set.
        /// </summary>
        protected internal string DeviceModelIdentifier
        {
            get
            {
                //V5.0 / V5.5 identifier
                if (Object.Properties[AttributeSet.ModelIdentifier] != null && !Object.Properties[AttributeSet.ModelIdentifier].IsDefault)
                    return Object.Properties[AttributeSet.ModelIdentifier].AsString().Value;

                //V6.5 identifier
                if (Object.Properties[AttributeSet.ModelIdentifierV65] != null && !Object.Properties[AttributeSet.ModelIdentifierV65].IsDefault)
                    return Object.Properties[AttributeSet.ModelIdentifierV65].AsString().Value;

                //UID identifier is last, if we have to fallback
                if (Object.Properties[AttributeSet.UID] != null && !Object.Properties[AttributeSet.UID].IsDefault)
                    return Object.Properties[AttributeSet.UID].AsHexBinary().Value.ToString().ToUpperInvariant();

                return null;
            }
        }


        public override string ToString()
        {
            // Picks the most specific label available: model name, then the property-based
            // identifier, then a generic unknown-device text.
            string deviceType = IsRoot ? "Root" : "Child";

            if (Model != null && Model.ModelName != null)
                return "<{0} {1}: {2}>".FormatInvariant(deviceType, Model.ModelName, Object.ObjectIdentifier);

            if (DeviceModelIdentifier != null)
                return "<{0} {1}: {2}>".FormatInvariant(deviceType, DeviceModelIdentifier, Object.ObjectIdentifier);

            return "<Unknown {0} Device: {1}>".FormatInvariant(deviceType, Object.ObjectIdentifier);
        }


        /// <summary>
        /// Unlike DeviceModelIdentifier, this never returns null, because it falls back to the
        /// object's reference plus a fixed suffix.
        /// </summary>
        internal string GetMissingModelIdentifier()
        {
            string identifier = DeviceModelIdentifier;
            if (identifier != null)
                return identifier;

            return Object.Reference + " (unknown model)";
        }


        #region IEquatable Implementation

        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            Device device = obj as Device;
            if (null == device)
                return false;

            // Identity is by reference of the wrapped Object, so two separate Device instances
            // wrapping one Object are equal.
            return ReferenceEquals(Object, device.Object);
        }


        public override int GetHashCode()
        {
            // Unchecked lets the multiplication wrap on overflow instead of throwing. The hash
            // depends only on Object, matching Equals.
            unchecked
            {
                const Int32 seed = 7919;
                const Int32 factor = 486187739;

                int hash = seed;
                hash = hash * factor + Object.GetHashCode();
                return hash;
            }
        }


        public bool Equals(Device other)
        {
            if (other == null)
                return false;

            return ReferenceEquals(Object, other.Object);
        }


        public static bool operator == (Device a, Device b)
        {
            //NOTE: Short circuit nulls
            if (ReferenceEquals(a, null) && ReferenceEquals(b, null))
                return true;
            //NOTE: Not using short circuit for a null b or null a because a null a will try and invoke equals on b
            else if (ReferenceEquals(a, null) || ReferenceEquals(b, null))
                return false;

            // Both are known non-null here, so Equals(Device) is called safely.
            return a.Equals(b);
        }


        public static bool operator != (Device a, Device b)
        {
            return !(a == b);
        }

        #endregion


        public abstract Object Object
        {
            get;
            protected set;
        }


        public abstract bool IsRoot
        {
            get;
        }


        public abstract IEnumerable<HardwarePort> Ports
        {
            get;
        }


        public abstract IEnumerable<HardwarePoint> Points
        {
            get;
        }


        public abstract DeviceModel Model
        {
            get;
            set;
        }
    }
}
