using System;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// A weak reference to an object.
    /// </summary>
    public struct ObjectReference
    {
        /// <summary>
        /// Reference backing.
        /// </summary>
        public Reference Reference { get; }

        /// <summary>
        /// Construct a reference to an object.
        /// </summary>
        /// <param name="fullyQualifiedReference">Fully qualified reference to an object.</param>
        public ObjectReference(string fullyQualifiedReference)
        {
            // Each constructor picks the matching Reference subtype, so the backing type records
            // which form of reference was given.
            Reference = new FullyQualifiedReference(fullyQualifiedReference);
        }

        /// <summary>
        /// Construct a reference to an object.
        /// </summary>
        /// <param name="bacOid">BACoid reference to an object.</param>
        public ObjectReference(BACoid bacOid)
        {
            Reference = new BACoidReference(bacOid);
        }

        /// <summary>
        /// Construct a reference to an object.
        /// </summary>
        /// <param name="device">Device identifier.</param>
        /// <param name="objectBacOid">BACoid reference on the external device.</param>
        public ObjectReference(BACoid device, BACoid objectBacOid)
        {
            Reference = new ExternalBACoidReference(device, objectBacOid);
        }

        /// <summary>
        /// Construct with backing.
        /// </summary>
        /// <param name="reference">Backing reference.</param>
        public ObjectReference(Reference reference)
        {
            // The backing may be null here, and the default struct value also has a null
            // Reference; Equals, GetHashCode and ToString all handle that case.
            Reference = reference;
        }

        /// <summary>
        /// Equals.
        /// </summary>
        /// <returns>Equals state.</returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (obj is ObjectReference other)
            {
                // Equality is decided by the backing references, so ObjectReference equality
                // follows whatever Equals the Reference subtype defines.
                return Equals(Reference, other.Reference);
            }
            return false;
        }

        /// <summary>
        /// Get hash code.
        /// </summary>
        /// <returns>Hash code.</returns>
        public override int GetHashCode()
        {
            // A null backing gives a hash of 0, which keeps the hash consistent with two
            // null-backed references being equal.
            if (Reference == null)
            {
                return 0;
            }
            return Reference.GetHashCode();
        }
        
        /// <summary>
        /// Print to string.
        /// </summary>
        /// <returns>String description.</returns>
        public override string ToString()
            => Reference?.ToString() ?? string.Empty;

        /// <summary>
        /// Equals.
        /// </summary>
        /// <param name="a">Object a.</param>
        /// <param name="b">Object b.</param>
        /// <returns>Comparison flag.</returns>
        public static bool operator ==(ObjectReference a, ObjectReference b)
        {
            // The static object.Equals treats two null backings as equal, so two default
            // ObjectReference values compare equal.
            return Equals(a.Reference, b.Reference);
        }

        /// <summary>
        /// Not Equals.
        /// </summary>
        /// <param name="a">Object a.</param>
        /// <param name="b">Object b.</param>
        /// <returns>Comparison flag.</returns>
        public static bool operator !=(ObjectReference a, ObjectReference b)
            => !(a == b);
    }
}
