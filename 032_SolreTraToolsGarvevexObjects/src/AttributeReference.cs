using System;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// Uniquely identifies an attribute within a single or across multiple BACnet devices.
    /// </summary>
    public struct AttributeReference
    {
        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="fullyQualifiedReference">The fully-qualified reference to the object.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(string fullyQualifiedReference, Constants.AttributeSet attribute)
        {
            // Every constructor sets both properties. The int overloads differ only in cutting the
            // attribute to 16 bits.
            this.Attribute = attribute;
            // A null path is stored as an empty fully-qualified reference, so Reference is never
            // null after this constructor. Only default(AttributeReference) has a null Reference.
            this.Reference = new FullyQualifiedReference(fullyQualifiedReference ?? "");
        }

        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="bacOid">The BACoid of the object.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(BACoid bacOid, Constants.AttributeSet attribute)
        {
            this.Attribute = attribute;
            this.Reference = new BACoidReference(bacOid);
        }

        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="device">The BACoid of the device the object is on.</param>
        /// <param name="objectBacOid">The BACoid of the object on that device.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(BACoid device, BACoid objectBacOid, Constants.AttributeSet attribute)
        {
            this.Attribute = attribute;
            this.Reference = new ExternalBACoidReference(device, objectBacOid);
        }

        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="reference">An object reference.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(Reference reference, Constants.AttributeSet attribute)
        {
            this.Attribute = attribute;
            // A null reference becomes an empty fully-qualified reference, so passing null here
            // gives a value equal to one built from the empty string with the same attribute.
            this.Reference = reference ?? new FullyQualifiedReference("");
        }

        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="fullyQualifiedReference">The fully-qualified reference to the object.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(string fullyQualifiedReference, int attribute)
        {
            // The cast keeps only the low 16 bits and no range check is made: 65621 (65536 + 85)
            // becomes 85, and -1 becomes 65535.
            this.Attribute = (Constants.AttributeSet)(ushort)attribute;
            this.Reference = new FullyQualifiedReference(fullyQualifiedReference ?? "");
        }

        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="bacOid">The BACoid of the object.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(BACoid bacOid, int attribute)
        {
            this.Attribute = (Constants.AttributeSet)(ushort)attribute;
            this.Reference = new BACoidReference(bacOid);
        }

        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="device">The BACoid of the device the object is on.</param>
        /// <param name="objectBacOid">The BACoid of the object on that device.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(BACoid device, BACoid objectBacOid, int attribute)
        {
            this.Attribute = (Constants.AttributeSet)(ushort)attribute;
            this.Reference = new ExternalBACoidReference(device, objectBacOid);
        }

        /// <summary>
        /// Create an AttributeReference.
        /// </summary>
        /// <param name="reference">The object reference.</param>
        /// <param name="attribute">The attribute.</param>
        public AttributeReference(Reference reference, int attribute)
        {
            this.Attribute = (Constants.AttributeSet)(ushort)attribute;
            this.Reference = reference ?? new FullyQualifiedReference("");
        }

        /// <summary>
        /// An object reference.
        /// </summary>
        public Reference Reference { get; }

        /// <summary>
        /// The attribute.
        /// </summary>
        public Constants.AttributeSet Attribute { get; }

        /// <summary>
        /// Gets the string representation of the attribute reference.
        /// </summary>
        /// <returns>The string representation of the attribute reference.</returns>
        public override string ToString()
        {
            // The attribute prints as its number, e.g. "0:5 - 85". A default value with no
            // reference prints as " - 0".
            return (this.Reference?.ToString() + " - " + (int)this.Attribute);
        }

        /// <summary>
        /// Determines whether the given object is an AttributeReference and contains the same information as this object.
        /// </summary>
        /// <param name="obj">The object to test against.</param>
        /// <returns>True, if the object is this attribute reference.  False, if otherwise.</returns>
        public override bool Equals(object obj)
        {
            if (!(obj is AttributeReference))
                return false;

            var test = (AttributeReference)obj;
            // object.Equals calls the reference's own override, so references of different kinds
            // never match even when their text is the same. Two null references do match.
            return object.Equals(this.Reference, test.Reference) &&
                this.Attribute == test.Attribute;
        }

        /// <summary>
        /// Gets the hash code for this attribute reference.
        /// </summary>
        /// <returns>The hash code for this attribute reference.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                int hash = 13;
                // When Reference is null the whole sum is null and nothing is added, so the hash
                // stays 13 before the attribute is mixed in. With attribute 85 the result is 13 +
                // 403 + 85 = 501.
                hash += ((hash * 31) + this.Reference?.GetHashCode()) ?? 0;
                hash += (hash * 31) + (int)this.Attribute;
                return hash;
            }
        }

        /// <summary>
        /// Determines if two attribute references are the same.
        /// </summary>
        /// <param name="a">An attribute reference.</param>
        /// <param name="b">Another attribute reference.</param>
        /// <returns>True, if the attribute references are the same. False, if otherwise.</returns>
        public static bool operator ==(AttributeReference a, AttributeReference b)
        {
            // Must agree with Equals so that == and dictionary lookups give the same answer.
            return a.Attribute == b.Attribute && object.Equals(a.Reference, b.Reference);
        }

        /// <summary>
        /// Determines if two attribute references are different.
        /// </summary>
        /// <param name="a">An attribute reference.</param>
        /// <param name="b">Another attribute reference.</param>
        /// <returns>True, if the attribute references are different. False, if otherwise.</returns>
        public static bool operator !=(AttributeReference a, AttributeReference b)
        {
            return !(a == b);
        }
    }
}
