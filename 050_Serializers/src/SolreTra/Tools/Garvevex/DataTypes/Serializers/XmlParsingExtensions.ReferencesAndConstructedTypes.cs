using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes.Serializers
{
	public static partial class XmlParsingExtensions
	{
		/// <summary>
		/// This namespace is used to find xsi:type on &lt;numeric&gt; elements. The attribute must
		/// be in this namespace URI, whatever its prefix.
		/// </summary>
		public static readonly XNamespace XsiNamespace = "http://www.w3.org/2001/XMLSchema-instance";

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Attribute Reference.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Attribute Reference (even
		/// though it would be 'null' itself).
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;attrref&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsAttributeReference(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "attrref";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Attribute Reference.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <attrref>
		///		<path>
		///			<BACoid id="</point with absolute reference>">
		///				Bldg. 2.LONEOFFICE
		///			</BACoid>
		///			<BACoid id="9">:1613727131</BACoid>
		///	</attrref>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "AttributeReference" /> that was populated.
		/// </returns>
		public static AttributeReference ToAttributeReference(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsAttributeReference(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <attrref> element: " + xml.ToString());
			}

			// The "id" attribute is required and must be an unsigned 32-bit integer. It becomes
			// the AttributeId.
			uint id;
			string idString = xml.Attribute("id")?.Value;
			if (idString != null)
			{
				if (!idString.TryToUInt32(out id))
				{
					throw new FormatException("The \"id\" attribute must parse to an unsigned integer: " + xml.ToString());
				}
			}
			else
			{
				throw new FormatException("The given XML needs to have an \"id\" attribute: " + xml.ToString());
			}

			BACoid mainCoid = null;
			// The optional BACoid and devBACoid attributes are parsed by the string form of
			// ToBACoid, so their format is defined there and a bad value throws from that call.
			string mainCoidAttribute = xml.Attribute("BACoid")?.Value;
			if (mainCoidAttribute != null)
			{
				mainCoid = mainCoidAttribute.ToBACoid();
			}

			BACoid devCoid = null;
			string devCoidAttribute = xml.Attribute("devBACoid")?.Value;
			if (devCoidAttribute != null)
			{
				devCoid = devCoidAttribute.ToBACoid();
			}

			OctetString networkAddress = null;
			OctetString macAddress = null;
			string address = xml.Attribute("address")?.Value;
			if (address != null)
			{
				// The address is used only when it splits into exactly two parts, network then
				// MAC. "0A:1B" gives both parts. "0A:" gives a network and a null MAC. Any other
				// number of colons quietly leaves both null.
				string[] split = address.Split(':');
				if (split.Length == 2)
				{
					networkAddress = split[0].IsEmpty() ? null : split[0].ToOctetString();
					macAddress = split[1].IsEmpty() ? null : split[1].ToOctetString();
				}
			}

			// The element text is used as the attribute name.
			var attributeName = xml.Value;

			var attributeId = new AttributeId(id);

			return new AttributeReference(devCoid, mainCoid, networkAddress, macAddress, attributeName, attributeId);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Object Reference.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Object Reference (even
		/// though it would be 'null' itself).
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;objref&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsObjectReference(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "objref";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Object Reference.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <objref BACoid="8:2222?" network="2416c82410:?.?.?:?" value="@/Site/Building/?"/>
		/// ]]>
		/// 
		/// And another (this one with IPv6 values):
		/// 
		/// <![CDATA[
		/// <objref BACoid="8:2222?" network="0000000000:0123456789ABCDEF0123456789ABCDEF0123456789ABCDEF0123456789ABCDEF" value="@/Site/Building/?"/>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "ObjectReference" /> that was populated.
		/// </returns>
		public static ObjectReference ToObjectReference(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsObjectReference(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <objref> element: " + xml.ToString());
			}

			BACoid mainCoid = null;
			string mainCoidAttribute = xml.Attribute("BACoid")?.Value;
			if (mainCoidAttribute != null)
			{
				mainCoid = mainCoidAttribute.ToBACoid();
			}

			BACoid devCoid = null;
			string devCoidAttribute = xml.Attribute("devBACoid")?.Value;
			if (devCoidAttribute != null)
			{
				devCoid = devCoidAttribute.ToBACoid();
			}

			OctetString networkAddress = null;
			OctetString macAddress = null;
			// Same address rule as in ToAttributeReference: exactly one colon, and an empty side
			// becomes null.
			string address = xml.Attribute("address")?.Value;
			if (address != null)
			{
				string[] split = address.Split(':');
				if (split.Length == 2)
				{
					networkAddress = split[0].IsEmpty() ? null : split[0].ToOctetString();
					macAddress = split[1].IsEmpty() ? null : split[1].ToOctetString();
				}
			}

			var value = xml.Value;

			return new ObjectReference(devCoid, mainCoid, networkAddress, macAddress, value);
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a simple Object Reference.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "BACoidReference" /> that was populated.
		/// </returns>
		public static BACoidReference ToBACoidReference(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			// Reads the same <objref> element as ToObjectReference, but keeps only the BACoid
			// attribute, which is required here.
			if (!XmlParsingExtensions.IsObjectReference(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <objref> element: " + xml.ToString());
			}

			BACoid mainCoid;
			string mainCoidAttribute = xml.Attribute("BACoid")?.Value;
			if (mainCoidAttribute != null)
			{
				mainCoid = mainCoidAttribute.ToBACoid();
			}
			else
			{
				throw new FormatException("The given XML needs to have a \"BACoid\" attribute: " + xml.ToString());
			}

			return new BACoidReference(mainCoid);
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a simple external Object Reference.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "ExternalBACoidReference" /> that was populated.
		/// </returns>
		public static ExternalBACoidReference ToExternalBACoidReference(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsObjectReference(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <objref> element: " + xml.ToString());
			}

			BACoid mainCoid;
			string mainCoidAttribute = xml.Attribute("BACoid")?.Value;
			if (mainCoidAttribute != null)
			{
				mainCoid = mainCoidAttribute.ToBACoid();
			}
			else
			{
				throw new FormatException("The given XML needs to have a \"BACoid\" attribute: " + xml.ToString());
			}

			// Both BACoid and devBACoid are required. A missing one throws, and no default is
			// used.
			BACoid devCoid;
			string devCoidAttribute = xml.Attribute("devBACoid")?.Value;
			if (devCoidAttribute != null)
			{
				devCoid = devCoidAttribute.ToBACoid();
			}
			else
			{
				throw new FormatException("The given XML needs to have a \"devBACoid\" attribute: " + xml.ToString());
			}

			return new ExternalBACoidReference(devCoid, mainCoid);
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Fully Qualified Object Reference.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "FullyQualifiedReference" /> that was populated.
		/// </returns>
		public static FullyQualifiedReference ToFullyQualifiedReference(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsObjectReference(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <objref> element: " + xml.ToString());
			}

			// Only the element text is used. All attributes on <objref> are ignored.
			var value = xml.Value;

			return new FullyQualifiedReference(value);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Unsigned Byte.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Unsigned Byte.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;unsignedByte&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsUnsignedByte(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "unsignedByte";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Unsigned Byte.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <unsignedByte>0</unsignedByte>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "UnsignedByte" /> that was populated.
		/// </returns>
		public static UnsignedByte ToUnsignedByte(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsUnsignedByte(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <unsignedByte> element: " + xml.ToString());
			}
			// The value must fit 0 to 255.
			byte val = xml.Value.ToByte();

			return new UnsignedByte(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Unsigned Long.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Unsigned Long.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;unsignedLong&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsUnsignedLong(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "unsignedLong";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Unsigned Long.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <unsignedLong>0</unsignedLong>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "UnsignedLong" /> that was populated.
		/// </returns>
		public static UnsignedLong ToUnsignedLong(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsUnsignedLong(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <unsignedLong> element: " + xml.ToString());
			}
			// <unsignedLong> is read as a 32-bit unsigned value, 0 to 4294967295.
			uint val = xml.Value.ToUInt32();

			return new UnsignedLong(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Unsigned Short.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Unsigned Short.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;unsignedShort&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsUnsignedShort(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "unsignedShort";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Unsigned Short.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <unsignedShort>0</unsignedShort>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "UnsignedShort" /> that was populated.
		/// </returns>
		public static UnsignedShort ToUnsignedShort(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsUnsignedShort(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <unsignedShort> element: " + xml.ToString());
			}
			// The value must fit 0 to 65535.
			ushort val = xml.Value.ToUInt16();

			return new UnsignedShort(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a data type.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the name of the outermost element corresponds to one of the data
		/// types, false otherwise.
		/// </returns>
		public static bool IsDataTypeValue(this XElement xml)
		{
			if (xml == null)
			{
				return false;
			}
			return types.ContainsKey(xml.Name.LocalName);
		}

		/// <summary>
		/// Parse the <see cref = "XElement" /> as an <see cref="IDataTypeValue" />.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC or Document 10a.</param>
		/// <returns>
		/// The <see cref = "IDataTypeValue" /> that was populated.
		/// </returns>
		public static IDataTypeValue ToDataTypeValue(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}

			// Nil comes first, so a nil-flagged element of any name, even one not in the table,
			// parses as Null rather than being rejected.
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				return xml.ToNullDataType();
			}
			if (!types.TryGetValue(xml.Name.LocalName, out var fun))
			{
				throw new FormatException("The given XML needs to have a single top-level element that corresponds to one of the data types: " + xml.ToString());
			}
			return fun(xml);
		}

		/// <summary>
		/// Parse the <see cref = "XElement" /> as an <typeparamref name="T"/>.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC or Document 10a.</param>
		/// <returns>
		/// The <see cref = "IDataTypeValue" /> that was populated.
		/// </returns>
		public static T ToDataType<T>(this XElement xml) where T : IDataTypeValue
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}

			IDataTypeValue val = xml.ToDataTypeValue();
			// An exact runtime type match is needed. Requesting an interface or base type always
			// fails, and a nil element fails unless Null is requested.
			if (val.GetType() != typeof(T))
			{
				throw new FormatException("The given xml was not of the type you requested (" + typeof(T).Name + "). " + xml.ToString());
			}

			return (T)val;
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Array.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Array.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;array&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsArray(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "array";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Array.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <array>
		///		<date>unspecifiedMonth January The 3d dayOfWeek</date>
		///		<date>unspecifiedMonth January The 3d dayOfWeek</date>
		///	</array>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC or Document 10a.</param>
		/// <returns>
		/// The <see cref = "Array" /> that was populated.
		/// </returns>
		public static Array ToArray(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsArray(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <array> element: " + xml.ToString());
			}

			// type stays Boolean when the array has no element children, so an empty <array> is
			// reported as a Boolean array.
			bool first = false;
			DataType type = DataType.Boolean;
			var values = new List<IDataTypeValue>();

			// Iterate over each child.
			foreach (var element in xml.Elements())
			{
				// Elements() yields only elements, so this test always passes.
				if (element.NodeType == XmlNodeType.Element)
				{
					IDataTypeValue val = element.ToDataTypeValue();

					if (!first)
					{
						first = true;
						if (val.Type == DataType.Null)
						{
							type = element.GetDataType();
						}
						else
						{
							type = val.Type;
						}
					}
					else if(!val.Type.IsAssignableTo(type) && val.Type != DataType.Null)
					{
						if (type.IsAssignableTo(DataType.Numeric) && val.Type.IsAssignableTo(DataType.Numeric))
						{
							type = DataType.Numeric;
						}
						else
						{
							throw new FormatException(string.Format("All array values must be assignable to its main data type. The main data type was {0} and a(n) {1} was encountered.", type, val.Type));
						}
					}
					values.Add(val);
				}
			}

			return new Array(type, values);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a List.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a List.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;list&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsList(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "list";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a List.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <list>
		///		<listElement>
		///			<date>unspecifiedMonth January The 3d dayOfWeek</date>
		///		</listElement>
		///		<listElement>
		///			<date>unspecifiedMonth January The 3d dayOfWeek</date>
		///		</listElement>
		///	</list>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC or Document 10a.</param>
		/// <returns>
		/// The <see cref = "List" /> that was populated.
		/// </returns>
		public static List ToList(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsList(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <list> element: " + xml.ToString());
			}

			var values = new List<IDataTypeValue>();

			// Iterate over each list element.
			foreach (var element in xml.Elements())
			{
				// Every child must be a <listElement>. Only its first child element is parsed, and
				// any further children are ignored.
				if (element.Name.LocalName != "listElement")
				{
					throw new FormatException("The <list> needs to have only <listElement> children: " + xml.ToString());
				}
				// A text-only <listElement> has no child element and is rejected.
				XElement child = element.Elements().FirstOrDefault();
				if (child == null)
				{
					throw new FormatException("The <listElement> had no value inside");
				}

				values.Add(child.ToDataTypeValue());
			}

			return new List(values);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a ListOf.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a ListOf.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;listof&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsListOf(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "listof";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a ListOf.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <listof>
		///		<date>unspecifiedMonth January The 3d dayOfWeek</date>
		///		<date>unspecifiedMonth January The 3d dayOfWeek</date>
		///	</listof>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "ListOf" /> that was populated.
		/// </returns>
		public static ListOf ToListOf(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsListOf(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <listof> element: " + xml.ToString());
			}

			bool first = false;
			// An empty <listof> is reported as Boolean, as in ToArray.
			DataType type = DataType.Boolean;
			var values = new List<IDataTypeValue>();

			// Iterate over each child.
			foreach (var element in xml.Elements())
			{
				if (element.NodeType == XmlNodeType.Element)
				{
					IDataTypeValue val = element.ToDataTypeValue();

					if (!first)
					{
						first = true;
						// Unlike ToArray, a leading null sets the main type to Null, and later
						// nulls are not exempted. Mixing nulls with values therefore depends on
						// IsAssignableTo.
						type = val.Type;
					}
					else if (!val.Type.IsAssignableTo(type))
					{
						if (type.IsAssignableTo(DataType.Numeric) && val.Type.IsAssignableTo(DataType.Numeric))
						{
							type = DataType.Numeric;
						}
						else
						{
							throw new FormatException(string.Format("All listof values must be assignable to its main data type. The main data type was {0} and a(n) {1} was encountered.", type, val.Type));
						}
					}
					values.Add(val);
				}
			}

			return new ListOf(type, values);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Struct.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Struct.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;struct&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsStruct(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "struct";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Struct.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <struct>
		///		<structElement>
		///			<date>unspecifiedMonth January The 3d dayOfWeek</date>
		///		</structElement>
		///		<structElement>
		///			<snum set="0">0</snum>
		///		</structElement>
		///	</struct>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Struct" /> that was populated.
		/// </returns>
		public static Struct ToStruct(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsStruct(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <struct> element: " + xml.ToString());
			}

			var values = new List<IDataTypeValue>();

			// Iterate over each struct element.
			foreach (var element in xml.Elements())
			{
				if (element.Name.LocalName != "structElement")
				{
					throw new FormatException("The <struct> needs to have only <structElement> children: " + xml.ToString());
				}
				// Only the first child of each <structElement> is parsed. Child order is kept, and
				// no field names are recorded.
				XElement child = element.Elements().FirstOrDefault();
				if (child == null)
				{
					throw new FormatException("The <structElement> had no value inside");
				}

				values.Add(child.ToDataTypeValue());
			}

			return new Struct(values);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Numeric Primitive of type int.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// Returns true if the given element is a Numeric Primitive (with the XML namespace
		/// "xsi").
		/// </returns>
		public static bool IsNumericInt(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			if (xml.Name.LocalName != "numeric")
			{
				return false;
			}
			// This needs both the exact prefixed string "xsd:int" and an xsi-namespaced type
			// attribute. A different prefix for the XML Schema namespace would not match.
			return xml.Attribute(XsiNamespace + "type")?.Value == "xsd:int";
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Numeric Primitive of type float.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// Returns true if the given element is a Numeric Primitive (with the XML namespace
		/// "xsi").
		/// </returns>
		public static bool IsNumericFloat(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			if (xml.Name.LocalName != "numeric")
			{
				return false;
			}
			return xml.Attribute(XsiNamespace + "type")?.Value == "xsd:float";
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Numeric Primitive of type double.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// Returns true if the given element is a Numeric Primitive (with the XML namespace
		/// "xsi").
		/// </returns>
		public static bool IsNumericDouble(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			if (xml.Name.LocalName != "numeric")
			{
				return false;
			}
			return xml.Attribute(XsiNamespace + "type")?.Value == "xsd:double";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an int, float, or double and returns
		/// the respective primitive value wrapped inside the appropriate object. This method
		/// is to be used on xml of type "numeric."
		/// </summary>
		/// <remarks>
		/// An example given of an appropriate (xsi) input into this method is as follows (with the namespace
		/// of the element omitted, with the xsi (defined as "http://www.w3.org/2001/XMLSchema-instance") and
		/// xsd (defined as "http://www.w3.org/2001/XMLSchema") namespaces also omitted.
		/// 
		/// <![CDATA[
		/// <numeric xsi:type="xsd:int">1234</numeric>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The value (wrapped in an object) that was populated.
		/// </returns>
		public static IDataTypeValue ToNumericPrimitive(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}

			// The xsi:type decides the wrapper: int gives Long, float gives Float, double gives
			// Double. A <numeric> with no type or another type falls through and throws.
			if (IsNumericInt(xml))
			{
				// An empty int ("") will give a parse failure.
				return new Long(xml.Value.ToInt32());
			}
			if (IsNumericFloat(xml))
			{
				return new Float(xml.Value.ToFloat());
			}
			if (IsNumericDouble(xml))
			{
				return new Double(xml.Value.ToDouble());
			}

			throw new FormatException("The given XML needs to have a single top-level <numeric> element: " + xml.ToString());
		}
	}
}
