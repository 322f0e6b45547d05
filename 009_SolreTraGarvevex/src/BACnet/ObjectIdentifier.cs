using System;

namespace SolreTra.Garvevex.BACnet
{
    /// <summary>
    /// A Structure containing the BACnet Object Identifier information
    /// </summary>
    public struct ObjectIdentifier : IEquatable<ObjectIdentifier>
    {
        /// <summary>
        /// The object type sits in the top 10 bits of rawValue and the instance number in the low
        /// 22 bits.
        /// </summary>
        private const int MaxObjectTypeValue = 1023;
        private const int MaxInstanceNumberValue = 4194303;
        private const int ObjectTypeOffset = 22;
        private const int InstanceNumberMask = 4194303;
        private readonly UInt32 rawValue;

        /// <summary>
        /// Constructor for a Object Identifired
        /// </summary>
        /// <param name="objectType">Numeric representation of the Object Type.  Must be between 0 and 1023.</param>
        /// <param name="instanceNumber">Numeric representation of the specific instance type.  Must be between 0 and 2<sup>22</sup>-1 (4194303).</param>
        public ObjectIdentifier(UInt32 objectType, UInt32 instanceNumber)
        {
            if (objectType > MaxObjectTypeValue)
            {
                throw new ArgumentOutOfRangeException("objectType", "objectType Must be less than 1024");
            }
            if (instanceNumber > MaxInstanceNumberValue)
            {
                throw new ArgumentOutOfRangeException("instanceNumber", "instanceNumber Must be less than 4194304");
            }
            // Example: type 8, instance 1234 gives 8 × 4194304 + 1234 = 33555666. The range checks
            // above keep the two parts from overlapping.
            rawValue = (objectType << ObjectTypeOffset) + instanceNumber;
        }

        /// <summary>
        /// No range check is needed, because every 32-bit value splits into a valid type and
        /// instance. The largest is type 1023, instance 4194303.
        /// </summary>
        public ObjectIdentifier(UInt32 uintValue)
        {
            rawValue = uintValue;
        }

        /// <summary>
        /// Convert a UInt32 representation of an ObjectIdentifier to an ObjectIdentifier
        /// </summary>
        /// <param name="value">Numeric repesentation a ObjectIdentifier like T_OBJECTS_Device_Instance__Any</param>
        /// <returns>Object containing the BACnet OID information</returns>
        public static ObjectIdentifier FromUInt32(UInt32 value)
        {
            return new ObjectIdentifier(value);
        }

        public UInt32 ObjectType
        {
            get { return rawValue >> ObjectTypeOffset; }
            // These setters always throw.
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ObjectType property is not supported"); }
        }
        public UInt32 InstanceNumber
        {
            get { return rawValue & InstanceNumberMask; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the InstanceNumber property is not supported"); }
        }

        /// <summary>
        /// Widened to Int64, so the value is never negative, unlike the explicit int cast.
        /// </summary>
        public Int64 LongValue
        {
            get { return ToUInt32(); }
            set { throw new NotSupportedException("Setter is only to support XML serialization, Setting the LongValue property is not supported"); }
        }

        public UInt32 ToUInt32()
        {
            return rawValue;
        }

        #region System.object overrides

        // implement IEquatable<ObjectIdentifier> by comparing field values
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (!(obj is ObjectIdentifier))
            {
                return false;
            }

            var other = (ObjectIdentifier)obj;
            return Equals(other);
        }

        public override int GetHashCode()
        {
            return rawValue.GetHashCode();
        }

        // produce human readable output of this type
        public override string ToString()
        {
            return "(" + ObjectType + "," + InstanceNumber + ")";
        }
        #endregion

        public bool Equals(ObjectIdentifier other)
        {
            return rawValue == other.rawValue;
        }


        public static implicit operator ObjectIdentifier(uint oid)
        {
            return new ObjectIdentifier(oid);
        }

        public static implicit operator uint(ObjectIdentifier oid)
        {
            return oid.rawValue;
        }

        /// <summary>
        /// Values with object type 512 or higher become negative. For example, type 512, instance 0
        /// gives int.MinValue.
        /// </summary>
        public static explicit operator int(ObjectIdentifier oid)
        {
            return (int)oid.rawValue;
        }

        /// <summary>
        /// Negative ints map back to the same bit pattern, so this reverses the int cast.
        /// </summary>
        public static explicit operator ObjectIdentifier(int oid)
        {
            return new ObjectIdentifier((uint)oid);
        }
    }
}
