using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace SolreTra.Tools.Garvevex.DataTypes.Serializers
{
    /// <summary>
    /// Provides extension methods for XML serializing the data types.
    /// </summary>
    public static class XmlSerializingExtensions
    {
        /// <summary>
        /// Gets the <see cref="DataType"/> as its XML name.
        /// </summary>
        /// <param name="dataType">The data type.</param>
        /// <returns>The XML name for the data type.</returns>
        public static string AsXmlName(this DataType dataType)
        {
            // OctetString maps to "hexBinary", AttributeReference to "attrref" and ObjectReference
            // to "objref". In every other case the name is the lower-cased member name, except
            // BACoid, which keeps its casing.
            switch (dataType)
            {
                case DataType.Array:
                    return "array";
                case DataType.List:
                    return "list";
                case DataType.ListOf:
                    return "listof";
                case DataType.Struct:
                    return "struct";
                case DataType.BACoid:
                    return "BACoid";
                case DataType.Bits:
                    return "bits";
                case DataType.Boolean:
                    return "boolean";
                case DataType.Date:
                    return "date";
                case DataType.Double:
                    return "double";
                case DataType.Enum:
                    return "enum";
                case DataType.Float:
                    return "float";
                case DataType.Long:
                    return "long";
                case DataType.None:
                    return "none";
                case DataType.OctetString:
                    return "hexBinary";
                case DataType.OId:
                    return "oid";
                case DataType.Short:
                    return "short";
                case DataType.String:
                    return "string";
                case DataType.Time:
                    return "time";
                case DataType.AttributeReference:
                    return "attrref";
                case DataType.ObjectReference:
                    return "objref";
                case DataType.UnsignedByte:
                    return "unsignedByte";
                case DataType.UnsignedLong:
                    return "unsignedLong";
                case DataType.UnsignedShort:
                    return "unsignedShort";
                case DataType.Numeric:
                    return "numeric";
                default:
                    // this shouldn't never happen, but if it does, we cannot very well continue...
                    throw new ArgumentOutOfRangeException(nameof(dataType));
            }
        }

        /// <summary>
        /// The standard core namespace for Garvevex data types.
        /// </summary>
        public static readonly XNamespace CoreNamespace = XNamespace.Get("http://solretra.com/GarvevexIII/2002/3/Core");
        /// <summary>
        /// The XML Schema instance namespace.
        /// </summary>
        public static readonly XNamespace XsiNamespace = XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance");
        static readonly XName XsiNil = XsiNamespace + "nil";

        /// <summary>
        /// Keys are concrete runtime types, not DataType values, because several classes share one
        /// element. BACoidReference, ExternalBACoidReference and FullyQualifiedReference all write
        /// "objref" like ObjectReference.
        /// </summary>
        static Dictionary<Type, Func<IDataTypeValue, XElement>> types = new Dictionary<Type, Func<IDataTypeValue, XElement>>
        {
            { typeof(Array),               val => ((Array)val).AsXml() },
            { typeof(List),                val => ((List)val).AsXml() },
            { typeof(ListOf),              val => ((ListOf)val).AsXml() },
            { typeof(Struct),              val => ((Struct)val).AsXml() },
            { typeof(BACoid),              val => ((BACoid)val).AsXml() },
            { typeof(BitString),           val => ((BitString)val).AsXml() },
            { typeof(Boolean),             val => ((Boolean)val).AsXml() },
            { typeof(Date),                val => ((Date)val).AsXml() },
            { typeof(Double),              val => ((Double)val).AsXml() },
            { typeof(EnumMember),          val => ((EnumMember)val).AsXml() },
            { typeof(Float),               val => ((Float)val).AsXml() },
            { typeof(Long),                val => ((Long)val).AsXml() },
            { typeof(Null),                val => ((Null)val).AsXml() },
            { typeof(OctetString),         val => ((OctetString)val).AsXml() },
            { typeof(OId),                 val => ((OId)val).AsXml() },
            { typeof(Short),               val => ((Short)val).AsXml() },
            { typeof(String),              val => ((String)val).AsXml() },
            { typeof(Time),                val => ((Time)val).AsXml() },
            { typeof(AttributeReference),  val => ((AttributeReference)val).AsXml() },
            { typeof(ObjectReference),     val => ((ObjectReference)val).AsXml() },
            { typeof(BACoidReference),     val => ((BACoidReference)val).AsXml() },
            { typeof(ExternalBACoidReference), val => ((ExternalBACoidReference)val).AsXml() },
            { typeof(FullyQualifiedReference), val => ((FullyQualifiedReference)val).AsXml() },
            { typeof(UnsignedByte),        val => ((UnsignedByte)val).AsXml() },
            { typeof(UnsignedLong),        val => ((UnsignedLong)val).AsXml() },
            { typeof(UnsignedShort),       val => ((UnsignedShort)val).AsXml() },
        };

        /// <summary>
        /// These names must stay the same as the strings in AsXmlName and the element names used by
        /// the typed AsXml overloads. A nil element for a flavor has to carry the same name as a
        /// real value of that type.
        /// </summary>
        static Dictionary<DataType, XName> typeToElementName = new Dictionary<DataType, XName>
        {
            { DataType.Array, CoreNamespace + "array" },
            { DataType.List, CoreNamespace + "list" },
            { DataType.ListOf, CoreNamespace + "listof" },
            { DataType.Struct, CoreNamespace + "struct" },
            { DataType.BACoid, CoreNamespace + "BACoid" },
            { DataType.Bits, CoreNamespace + "bits" },
            { DataType.Boolean, CoreNamespace + "boolean" },
            { DataType.Date, CoreNamespace + "date" },
            { DataType.Double, CoreNamespace + "double" },
            { DataType.Enum, CoreNamespace + "enum" },
            { DataType.Float, CoreNamespace + "float" },
            { DataType.Long, CoreNamespace + "long" },
            { DataType.None, CoreNamespace + "none" },
            { DataType.OctetString, CoreNamespace + "hexBinary" },
            { DataType.OId, CoreNamespace + "oid" },
            { DataType.Short, CoreNamespace + "short" },
            { DataType.String, CoreNamespace + "string" },
            { DataType.Time, CoreNamespace + "time" },
            { DataType.AttributeReference, CoreNamespace + "attrref" },
            { DataType.ObjectReference, CoreNamespace + "objref" },
            { DataType.UnsignedByte, CoreNamespace + "unsignedByte" },
            { DataType.UnsignedLong, CoreNamespace + "unsignedLong" },
            { DataType.UnsignedShort, CoreNamespace + "unsignedShort" },
            { DataType.Numeric, CoreNamespace + "numeric" },
        };
        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this BACoid value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            XElement retval = new XElement(CoreNamespace + "BACoid");
            // The class goes into the id attribute and the instance number goes into the element
            // text.
            retval.SetAttributeValue("id", value.Class.AsString());
            retval.Value = value.Instance.AsString();

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <param name="includeSet">Whether or not to include the <see cref="BitString.Set"/> within the XML representation.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this BitString value, bool includeSet = true)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            XElement retval = new XElement(CoreNamespace + "bits");

            // The set attribute is written only when includeSet is true and Set is not null. The
            // default is to include it. The generic IDataTypeValue dispatch always uses the
            // default.
            if (includeSet && value.Set is { } set)
            {
                retval.SetAttributeValue("set", set.AsString());
            }

            var builder = new StringBuilder();

            // Bits are written in enumeration order, one character each. For example, the bits
            // true, false, true give "101". An empty bit string gives an empty element.
            foreach (var bit in value)
            {
                builder.Append(bit ? '1' : '0');
            }

            retval.Value = builder.ToString();

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Boolean value)
        {
            return new XElement(CoreNamespace + "boolean")
            {
                Value = value.Value.AsString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Date value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            return new XElement(CoreNamespace + "date")
            {
                Value = value.ToString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Double value)
        {
            // Using a round-trippable string lets the parsed text give back the same double. A
            // shorter default format could lose the last digits.
            return new XElement(CoreNamespace + "double")
            {
                Value = value.Value.ToRoundtripableString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <param name="includeSet">Whether or not to include the <see cref="EnumMember.Set"/> within the XML representation.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this EnumMember value, bool includeSet = true)
        {
            // Unlike most overloads here, this one does not check value for null, so a null value
            // fails on its first member access rather than with ArgumentNullException.
            XElement retval = new XElement(CoreNamespace + "enum");

            // This follows the same rule as bits: the set attribute is written only when requested
            // and present, and the element text is the member.
            if (includeSet && value.Set is { } set)
            {
                retval.SetAttributeValue("set", set.AsString());
            }

            retval.Value = value.Member.AsString();

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Float value)
        {
            // The float is also written in a round-trippable form, so reading it back gives the
            // same single-precision value.
            return new XElement(CoreNamespace + "float")
            {
                Value = value.Value.ToRoundtripableString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Long value)
        {
            return new XElement(CoreNamespace + "long")
            {
                Value = value.Value.AsString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Null value)
        {
            // A plain Null with no flavor becomes an empty "none" element without a nil marker.
            // Only the flavored overload adds xsi:nil.
            return new XElement(CoreNamespace + "none");
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <param name="flavor">The type of data type being wrapped.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Null value, DataType flavor)
        {
            // The flavor must be a key of typeToElementName, or the indexer throws
            // KeyNotFoundException. Every DataType member that AsXmlName handles is a key there
            // too.
            var retval = new XElement(typeToElementName[flavor]);

            // Declaring the xsi prefix on the element itself keeps the nil attribute readable when
            // this element is saved on its own, outside any parent that declares the namespace.
            retval.SetAttributeValue(XNamespace.Xmlns + "xsi", XsiNamespace.NamespaceName);
            // "1" is a valid xsi:boolean lexical form, equal to "true".
            retval.SetAttributeValue(XsiNil, "1");

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this OId value)
        {
            return new XElement(CoreNamespace + "oid")
            {
                Value = value.Value.AsString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this OctetString value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            return new XElement(CoreNamespace + "hexBinary")
            {
                Value = value.ToString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Short value)
        {
            return new XElement(CoreNamespace + "short")
            {
                Value = value.Value.AsString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this String value)
        {
            return new XElement(CoreNamespace + "string")
            {
                Value = value.Value
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Time value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            return new XElement(CoreNamespace + "time")
            {
                Value = value.ToString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this AttributeReference value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            XElement retval = new XElement(CoreNamespace + "attrref");

            retval.SetAttributeValue("id", value.AttributeId.AsString());

            if (!(value.DeviceBACoid is null))
            {
                retval.SetAttributeValue("devBACoid", value.DeviceBACoid.AsString());
            }

            if (!(value.ObjectBACoid is null))
            {
                retval.SetAttributeValue("BACoid", value.ObjectBACoid.AsString());
            }

            var devAddr = value.DeviceAddress;
            var netAddr = value.NetworkAddress;

            // The address attribute is written only when at least one part exists. The colon is
            // always kept as the separator, so a device address alone gives "dev:", a network
            // address alone gives ":net", and both give "dev:net".
            if (!(devAddr is null) || !(netAddr is null))
            {
                var addr = "";

                if (!(devAddr is null))
                {
                    addr += devAddr.AsString();
                }

                addr += ":";

                if (!(netAddr is null))
                {
                    addr += netAddr.AsString();
                }

                retval.SetAttributeValue("address", addr);
            }

            // The element text is set explicitly to empty when there is no fully qualified
            // reference, so the element carries empty text rather than no text at all.
            if (!(value.FullyQualifiedReference is null))
            {
                // The fully qualified reference is written as element text, with the BACoid and
                // address parts kept in attributes.
                retval.Value = value.FullyQualifiedReference;
            }
            else
            {
                retval.Value = "";
            }

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this ObjectReference value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            XElement retval = new XElement(CoreNamespace + "objref");

            // Each BACoid attribute is written only when its part is present, so an object
            // reference can carry any mix of device, object, address and text.
            if (!(value.DeviceBACoid is null))
            {
                retval.SetAttributeValue("devBACoid", value.DeviceBACoid.AsString());
            }

            if (!(value.ObjectBACoid is null))
            {
                retval.SetAttributeValue("BACoid", value.ObjectBACoid.AsString());
            }

            var devAddr = value.DeviceAddress;
            var netAddr = value.NetworkAddress;

            // The address handling here mirrors AttributeReference: the attribute is present only
            // if either part exists, and it always contains the colon.
            if (!(devAddr is null) || !(netAddr is null))
            {
                var addr = "";

                if (!(devAddr is null))
                {
                    addr += devAddr.AsString();
                }

                addr += ":";

                if (!(netAddr is null))
                {
                    addr += netAddr.AsString();
                }

                retval.SetAttributeValue("address", addr);
            }

            if (!(value.FullyQualifiedReference is null))
            {
                retval.Value = value.FullyQualifiedReference;
            }
            else
            {
                retval.Value = "";
            }

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this BACoidReference value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            // The reference carries only the object BACoid, with no device BACoid and no text. It
            // shares the "objref" element name with the other reference kinds.
            XElement retval = new XElement(CoreNamespace + "objref");

            retval.SetAttributeValue("BACoid", value.Value.AsString());

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this ExternalBACoidReference value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            XElement retval = new XElement(CoreNamespace + "objref");

            // Both BACoids are written without null checks, so this overload expects the two parts
            // to be present on an external reference.
            retval.SetAttributeValue("devBACoid", value.DeviceBACoid.AsString());
            retval.SetAttributeValue("BACoid", value.ObjectBACoid.AsString());

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this FullyQualifiedReference value)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            return new XElement(CoreNamespace + "objref")
            {
                Value = value.Value
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this UnsignedByte value)
        {
            return new XElement(CoreNamespace + "unsignedByte")
            {
                Value = value.Value.AsString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this UnsignedLong value)
        {
            return new XElement(CoreNamespace + "unsignedLong")
            {
                Value = value.Value.AsString()
            };
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this UnsignedShort value)
        {
            return new XElement(CoreNamespace + "unsignedShort")
            {
                Value = value.Value.AsString()
            };
        }

        /// <summary>
        /// Gets the XML value representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type value as its XML representation.</returns>
        public static XElement AsXml(this IDataTypeValue value)
        {
            // Dispatch is on the exact runtime type, so a subclass of a listed type finds no entry
            // and falls through to NotImplementedException. Any new value type needs its own entry
            // in the types table.
            if (types.TryGetValue(value.GetType(), out var converter))
            {
                return converter(value);
            }

            throw new NotImplementedException("The given IDataValueType is not yet implemented for XML serialization.");
        }

        /// <summary>
        /// Gets the XML value representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <param name="flavor">The type of data type being wrapped (only used for <see cref="Null"/> values.)</param>
        /// <returns>The data type value as its XML representation.</returns>
        public static XElement AsXml(this IDataTypeValue value, DataType flavor)
        {
            // With flavor None any value is written as itself, a Null included, which gives the
            // plain "none" element. When the value's own type equals flavor, the flavor adds
            // nothing and the type-based dispatch is used.
            if (flavor == DataType.None || value.Type == flavor)
            {
                return value.AsXml();
            }
            else if (value.Type == DataType.None)
            {
                // Only a Null reaches this branch. It is written under the element name of the
                // requested flavor and marked nil, so a missing Long comes out as an empty "long"
                // element rather than "none".
                return ((Null)value).AsXml(flavor);
            }
            else
            {
                // A non-null value is never converted to another type. Asking for Float while
                // holding a Double throws here instead of writing a mismatched element.
                throw new ArgumentException($"If the data value is not null, the desired type ({flavor}) must match its type ({value.Type}).");
            }
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Array value)
        {
            XElement retval = new XElement(CoreNamespace + "array");

            // Array elements are added directly with no wrapper. Each one goes through the
            // runtime-type dispatch, so arrays nested inside arrays are written recursively.
            foreach (var element in value)
            {
                retval.Add(element.AsXml());
            }

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this List value)
        {
            XElement retval = new XElement(CoreNamespace + "list");

            // Each list item is wrapped in its own "listElement" child. This differs from array
            // and listof, which add their items directly.
            foreach (var element in value)
            {
                var wrapper = new XElement(CoreNamespace + "listElement");
                wrapper.Add(element.AsXml());
                retval.Add(wrapper);
            }

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this ListOf value)
        {
            var retval = new XElement(CoreNamespace + "listof");

            // ListOf items are added directly, the same way as array, with no per-item wrapper.
            foreach (var element in value)
            {
                retval.Add(element.AsXml());
            }

            return retval;
        }

        /// <summary>
        /// Gets the XML representation of the data type.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>The data type as XML.</returns>
        public static XElement AsXml(this Struct value)
        {
            XElement retval = new XElement(CoreNamespace + "struct");

            // Each struct member is wrapped in a "structElement" child. Member order follows the
            // enumeration order of the struct.
            foreach (var element in value)
            {
                var wrapper = new XElement(CoreNamespace + "structElement");
                wrapper.Add(element.AsXml());
                retval.Add(wrapper);
            }

            return retval;
        }
    }
}
