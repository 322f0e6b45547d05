using System;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Provides extensions to the <see cref="DataType"/> enum.
    /// </summary>
    public static class DataTypeExtensions
    {
        /// <summary>
        /// The numeric types.
        /// </summary>
        static readonly DataType[] Numerics = new[] { DataType.Boolean, DataType.EnumMember, DataType.Short, DataType.Long, DataType.Float, DataType.Double, DataType.UnsignedByte, DataType.UnsignedLong, DataType.UnsignedShort };

        /// <summary>
        /// Determines whether this instance is assignable to the specified type.
        /// </summary>
        /// <param name="myType">My type.</param>
        /// <param name="otherType">Other type.</param>
        /// <returns>If <c>true</c>, the first value can be assigned to the second.</returns>
        public static bool IsAssignableTo(this DataType myType, DataType otherType)
        {
            // If the types are the same, yes
            if (myType == otherType)
            {
                return true;
            }

            // If My Type is numeric and the other type is numeric, yes
            if (otherType == DataType.Numeric && Numerics.Contains(myType))
            {
                // Numeric is a wildcard that only receives. Each listed kind, Boolean included, is
                // assignable to Numeric, but Numeric is not assignable to any of them. So
                // IsAssignableTo(Short, Numeric) is true and IsAssignableTo(Numeric, Short) is
                // false.
                return true;
            }

            // There is no widening between concrete kinds: Short to Long is false.
            return false;
        }

        /// <summary>
        /// Determines whether this instance is assignable from the specified type.
        /// </summary>
        /// <param name="myType">My type.</param>
        /// <param name="otherType">Other type.</param>
        /// <returns>If <c>true</c>, the first value can be assigned by the second.</returns>
        public static bool IsAssignableFrom(this DataType myType, DataType otherType)
        {
            // If the types are the same, yes
            if (myType == otherType)
            {
                return true;
            }

            // If My Type is numeric and the other type is numeric, yes
            if (myType == DataType.Numeric && Numerics.Contains(otherType))
            {
                // This mirrors IsAssignableTo: a.IsAssignableFrom(b) equals b.IsAssignableTo(a)
                // for every pair.
                return true;
            }

            return false;
        }

        /// <summary>
        /// These cache defaults for kinds built by constructor. Each is created on first request,
        /// and the same instance is then returned to every later caller.
        /// </summary>
        static Struct? _DefaultStruct;
        static BACoid? _DefaultBACoid;
        static BitString? _DefaultBitString;
        static Date? _DefaultDate;
        static OctetString? _DefaultOctetString;
        static Time? _DefaultTime;
        static AttributeReference? _DefaultAttributeReference;
        static ObjectReference? _DefaultObjectReference;

        /// <summary>
        /// Returns the default value for the specified data type.
        /// </summary>
        /// <param name="myType">The data type.</param>
        /// <param name="memberType">The array/listof data type; if required [array_of/ARRAY / listof/LIST].</param>
        /// <returns>The default value.</returns>
        public static IDataTypeValue GetDefault(this DataType myType, DataType? memberType = default)
        {
            switch (myType)
            {
                case DataType.Array:
                    if (memberType.HasValue)
                    {
                        // Array and ListOf depend on the member type, so a new instance is built
                        // per call and none is cached.
                        return new Array(memberType.Value);
                    }
                    // Without a member type there is no Array or ListOf to return, so this throws.
                    throw new ArgumentException("Array defaults need a member type.");
                case DataType.List:
                    return List.Empty;
                case DataType.ListOf:
                    if (memberType.HasValue)
                    {
                        return new ListOf(memberType.Value);
                    }
                    throw new ArgumentException("ListOf defaults need a member type.");
                case DataType.Struct:
                    return _DefaultStruct ?? (_DefaultStruct = new Struct(0));
                case DataType.BACoid:
                    return _DefaultBACoid ?? (_DefaultBACoid = new BACoid(0, 0));
                case DataType.BitString:
                    return _DefaultBitString ?? (_DefaultBitString = new BitString(System.Array.Empty<bool>()));
                case DataType.Boolean:
                    return Boolean.False;
                case DataType.Date:
                    return _DefaultDate ?? (_DefaultDate = new Date(0, 0, 0, 0));
                case DataType.Double:
                    return Double.Zero;
                case DataType.EnumMember:
                    return new EnumMember(0);
                case DataType.Float:
                    return Float.Zero;
                case DataType.Long:
                    return Long.Zero;
                case DataType.OctetString:
                    return _DefaultOctetString ?? (_DefaultOctetString = new OctetString(Enumerable.Empty<Byte>()));
                case DataType.ObjectId:
                    return new OId(0);
                case DataType.Short:
                    return Short.Zero;
                case DataType.String:
                    return String.Empty;
                case DataType.Time:
                    return _DefaultTime ?? (_DefaultTime = new Time(0, 0, 0, 0));
                case DataType.AttributeReference:
                    return _DefaultAttributeReference ?? (_DefaultAttributeReference = new AttributeReference(new ObjectReference(), 0));
                case DataType.ObjectReference:
                    return _DefaultObjectReference ?? (_DefaultObjectReference = new ObjectReference());
                case DataType.UnsignedByte:
                    return UnsignedByte.Zero;
                case DataType.UnsignedLong:
                    return UnsignedLong.Zero;
                case DataType.UnsignedShort:
                    return UnsignedShort.Zero;
                case DataType.Numeric:
                    // Numeric has no value of its own; its default is a Short zero, which
                    // IsAssignableTo accepts as Numeric.
                    return Short.Zero;
                case DataType.Null:
                    return Null.Instance;
                default:
                    // Kinds without a case here throw NotImplementedException.
                    throw new NotImplementedException(string.Format("Default not implemented for {0}.", myType));
            }
        }
    }
}
