using System;
using System.Globalization;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// Identifies an object in a BACnet device.
    /// </summary>
    public struct BACoid
    {
        /// <summary>
        /// Create a new BACoid.
        /// </summary>
        /// <param name="id">The object identifier.</param>
        /// <param name="instance">The instance of the object.</param>
        public BACoid(int id, int instance) : this((ClassSet)(int)(ushort)id, instance) { }

        /// <summary>
        /// Create a new BACoid.
        /// </summary>
        /// <param name="id">The object identifier.</param>
        /// <param name="instance">The instance of the object.</param>
        public BACoid(ClassSet id, int instance)
        {
            // Ids run 0 to 1023 and instances 0 to 4194303, both inclusive, which fit in 10 and 22
            // bits. The int constructor casts through ushort first, so 65544 arrives here as 8,
            // while -1 arrives as 65535 and is rejected.
            Ensure.ArgumentRange<int>(nameof(id), (int)id, RangeExceptionStyle.Value, "0", 0, true, RangeExceptionStyle.Value, "1023", 1023, true);
            Ensure.ArgumentRange<int>(nameof(instance), instance, RangeExceptionStyle.Value, "0", 0, true, RangeExceptionStyle.Value, "4194303", 4194303, true);

            this.Id = id;
            this.Instance = instance;
        }

        /// <summary>
        /// A default BACoid.
        /// </summary>
        public static readonly BACoid Default = new BACoid(1023, 4194303);

        /// <summary>
        /// The object identifier.
        /// </summary>
        public ClassSet Id { get; private set; }

        /// <summary>
        /// The object instance.
        /// </summary>
        public int Instance { get; private set; }

        /// <summary>
        /// Gets the string representation of the BACoid in the format 'x:y', where
        /// x = the object id and
        /// y = the instance.
        /// </summary>
        /// <returns>The string representation of the BACoid.</returns>
        public override string ToString()
        {
            // Invariant digits give the same text on every machine. Id 8 with instance 12 gives
            // "8:12", the form ParseColonSeparatedBACoid reads.
            return ((int)this.Id).ToString("d", CultureInfo.InvariantCulture) + ":" +
                this.Instance.ToString("d", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Determines whether the given key is equal to this BACoid.
        /// </summary>
        /// <param name="a">A BACoid.</param>
        /// <param name="b">Another BACoid.</param>
        /// <returns>True, if the BACoids are equal.  False, if otherwise.</returns>
        public static bool operator ==(BACoid a, BACoid b)
        {
            return a.Id == b.Id && a.Instance == b.Instance;
        }

        /// <summary>
        /// Determines whether the given key is different than this BACoid.
        /// </summary>
        /// <param name="a">A BACoid.</param>
        /// <param name="b">Another BACoid.</param>
        /// <returns>True, if the BACoids are different.  False, if otherwise.</returns>
        public static bool operator !=(BACoid a, BACoid b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Determines whether the object is a BACoid equal to this BACoid.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is a BACoid equal to this BACoid.  False, if otherwise.</returns>
        public override bool Equals(object obj)
        {
            if (!(obj is BACoid))
                return false;

            var test = (BACoid)obj;

            unchecked
            {
                return Id == test.Id && Instance == test.Instance;
            }
        }

        /// <summary>
        /// Gets the hashcode for this BACoid.
        /// </summary>
        /// <returns>The hashcode for this BACOid.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                var hash = 13;
                // Id 8, instance 12: 13 + 403 + 8 = 424, then 424 + 13144 + 12 = 13580.
                hash += (hash * 31) + (int)Id;
                hash += (hash * 31) + Instance;
                return hash;
            }
        }

        /// <summary>
        /// Parses out a BACoid in the form id:instance.
        /// </summary>
        /// <param name="bacOid">The bacOid to parse.</param>
        /// <returns>A BACoid from the given string.</returns>
        public static BACoid ParseColonSeparatedBACoid(string bacOid)
        {
            // At most two parts: only the first colon splits, so any further colon stays in the
            // instance text. A null string throws NullReferenceException here.
            var split = bacOid.Split(new[] { ':' }, 2);
            if (split.Length != 2)
                throw new Exception("Invalid BACoid.  Expecting the format <BACnet class>:<instance>.  Found: " + bacOid);

            int id;
            if (!split[0].TryToInt32(out id))
            {
                throw new Exception("BACoid has invalid class id.  Expecting a number.  Found: " + split[0]);
            }

            int instance;
            if (!split[1].TryToInt32(out instance))
            {
                throw new Exception("BACoid has invalid instance.  Expecting a number.  Found: " + split[1]);
            }

            // Parsed numbers still pass the range checks, so "8:4194304" throws. The class id is
            // cut to 16 bits first, so "65544:12" gives 8:12.
            return new BACoid(id, instance);
        }
    }
}
