using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes.Serializers
{
	public static partial class XmlParsingExtensions
	{
		/// <summary>
		/// The static constructor fills the lookup table once, before any member of the class is
		/// used, so ToDataTypeValue and IsDataTypeValue can rely on it being ready.
		/// </summary>
		static XmlParsingExtensions()
		{
			// Keys are matched against the element's local name only, so a namespace prefix never
			// changes the outcome. Element names are matched case-sensitively: "Boolean" or
			// "BACOID" would not be found.
			types = new Dictionary<string, Func<XElement, IDataTypeValue>>()
			{
				{ "array", ToArray },
				{ "list", ToList },
				{ "listof", ToListOf },
				{ "struct", ToStruct },
				{ "BACoid", ToBACoid },
				{ "bits", ToBitString },
				{ "boolean", xml => ToBoolean(xml) },
				{ "date", ToDate },
				{ "double", xml => ToDouble(xml) },
				{ "enum", xml => ToEnumMember(xml) },
				{ "float", xml => ToFloat(xml) },
				{ "long", xml => ToLong(xml) },
				{ "none", ToNullDataType },
				{ "hexBinary", ToOctetString },
				{ "oid", xml => ToOId(xml) },
				{ "short", xml => ToShort(xml) },
				{ "string", ToStringDataType },
				{ "time", ToTime },
				{ "attrref", xml => ToAttributeReference(xml) },
				{ "objref", xml => ToObjectReference(xml) },
				{ "unsignedByte", xml => ToUnsignedByte(xml) },
				{ "unsignedLong", xml => ToUnsignedLong(xml) },
				{ "unsignedShort", xml => ToUnsignedShort(xml) },
				{ "numeric", xml => ToNumericPrimitive(xml) }
			};
		}

		/// <summary>
		/// Each key here has to match a case in AsDataType and GetDataType. If a name is added in
		/// one place and not the others, an element could parse but fail type lookup, or the
		/// reverse.
		/// </summary>
		private static Dictionary<string, Func<XElement, IDataTypeValue>> types;

		/// <summary>
		/// Maps an element name string to its DataType. Unknown names, including the empty string,
		/// throw ArgumentOutOfRangeException and never fall back to a default.
		/// </summary>
		public static DataType AsDataType(this string str)
		{
			if (str == null)
			{
				throw new ArgumentNullException(nameof(str));
			}
			switch (str)
			{
				case "array":
					return DataType.Array;
				case "list":
					return DataType.List;
				case "listof":
					return DataType.ListOf;
				case "struct":
					return DataType.Struct;
				case "BACoid":
					return DataType.BACoid;
				case "bits":
					return DataType.BitString;
				case "boolean":
					return DataType.Boolean;
				case "date":
					return DataType.Date;
				case "double":
					return DataType.Double;
				case "enum":
					return DataType.EnumMember;
				case "float":
					return DataType.Float;
				case "long":
					return DataType.Long;
				case "none":
					return DataType.Null;
				case "hexBinary":
					return DataType.OctetString;
				case "oid":
					return DataType.OId;
				case "short":
					return DataType.Short;
				case "string":
					return DataType.String;
				case "time":
					return DataType.Time;
				case "attrref":
					return DataType.AttributeReference;
				case "objref":
					return DataType.ObjectReference;
				case "unsignedByte":
					return DataType.UnsignedByte;
				case "unsignedLong":
					return DataType.UnsignedLong;
				case "unsignedShort":
					return DataType.UnsignedShort;
				case "numeric":
					return DataType.Numeric;
				default:
					throw new ArgumentOutOfRangeException(nameof(str));
			}
		}

		/// <summary>
		/// Repeats the AsDataType mapping, using the element's local name. ToArray calls this to
		/// find the declared type of a leading nil element whose value parsed as Null.
		/// </summary>
		public static DataType GetDataType(this XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException(nameof(element));
			}
			switch (element.Name.LocalName)
			{
				case "array":
					return DataType.Array;
				case "list":
					return DataType.List;
				case "listof":
					return DataType.ListOf;
				case "struct":
					return DataType.Struct;
				case "BACoid":
					return DataType.BACoid;
				case "bits":
					return DataType.BitString;
				case "boolean":
					return DataType.Boolean;
				case "date":
					return DataType.Date;
				case "double":
					return DataType.Double;
				case "enum":
					return DataType.EnumMember;
				case "float":
					return DataType.Float;
				case "long":
					return DataType.Long;
				case "none":
					return DataType.Null;
				case "hexBinary":
					return DataType.OctetString;
				case "oid":
					return DataType.OId;
				case "short":
					return DataType.Short;
				case "string":
					return DataType.String;
				case "time":
					return DataType.Time;
				case "attrref":
					return DataType.AttributeReference;
				case "objref":
					return DataType.ObjectReference;
				case "unsignedByte":
					return DataType.UnsignedByte;
				case "unsignedLong":
					return DataType.UnsignedLong;
				case "unsignedShort":
					return DataType.UnsignedShort;
				case "numeric":
					return DataType.Numeric;
				default:
					// An element named "none" gives DataType.Null here, since its name is checked
					// and its nil attribute is not.
					throw new ArgumentOutOfRangeException(nameof(element));
			}
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Notification Class.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Notification Class.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;BACoid&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsBACoid(this XElement xml)
		{
			// Null values are excluded first, so a nil-flagged <BACoid> counts as not a BACoid.
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "BACoid";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Notification Class.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <BACoid id="13">3</BACoid>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "BACoid" /> that was populated.
		/// </returns>
		public static BACoid ToBACoid(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			// This is checked before the name check so that a nil element gets the null-value
			// message, not the wrong-element one.
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsBACoid(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <BACoid> element: " + xml.ToString());
			}
			// The class number comes from the "id" attribute and the instance number from the
			// element text. For <BACoid id="13">3</BACoid> that gives class 13, instance 3.
			XAttribute idAttribute = xml.Attribute("id");
			if (idAttribute == null)
			{
				// e.g. <BACoid />
				throw new FormatException("The given XML needs to have a single top-level <BACoid> element with an \"id\" attribute: " + xml.ToString());
			}
			string classString = idAttribute.Value;
			string instanceString = xml.Value;

			// The class must fall in 0 to 1023 and the instance in 0 to 4194303. Those are the
			// largest values of 10 and 22 bits, 2^10 - 1 and 2^22 - 1, which together fill 32
			// bits.
			if (!ClassId.TryParse(classString, out ClassId @class) || (uint)@class > 1023u)
			{
				throw new FormatException("Unable to parse the class as an int from [0-1023]: " + classString + ".");
			}
			// Negative instances are rejected explicitly because they parse as signed Int32.
			if (!instanceString.TryToInt32(out int instance) || instance < 0 || instance > 4194303)
			{
				throw new FormatException("Unable to parse the instance as an int from [0-4194303]: " + instanceString + ".");
			}

			return new BACoid(@class, instance);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Bit String.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Bit String.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;bits&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsBitString(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "bits";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Bit String.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <bits>00011000</bits>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "BitString" /> that was populated.
		/// </returns>
		public static BitString ToBitString(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsBitString(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <bits> element: " + xml.ToString());
			}

			// When there is no "id", set stays null. A present but unparsable id throws rather
			// than being ignored.
			string setString = xml.Attribute("id")?.Value; // This attribute is optional.
			string valString = xml.Value;
			EnumSetId? set = null;
			if (setString != null)
			{
				if (!EnumSetId.TryParse(setString, out EnumSetId tempSet))
				{
					throw new FormatException("Unable to parse the set as an EnumSetId: " + setString + ".");
				}
				set = tempSet;
			}

			// One bool per character, in text order. "00011000" gives eight values, with indexes 3
			// and 4 true. An empty element gives an empty array.
			var values = new bool[valString.Length];
			for (int i = 0; i < valString.Length; i++)
			{
				switch (valString[i])
				{
					case '0':
						values[i] = false;
						break;
					case '1':
						values[i] = true;
						break;
					default:
						// Whitespace is not trimmed, so an indented or line-wrapped bit string
						// fails here on the first space or newline.
						throw new FormatException("Bit strings may only contain '0' and '1', found '" + valString[i] + "'.");
				}
			}

			return new BitString(set, values);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Boolean.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Boolean.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;boolean&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsBoolean(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "boolean";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Boolean.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <boolean>true</boolean>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Boolean" /> that was populated.
		/// </returns>
		public static Boolean ToBoolean(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsBoolean(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <boolean> element: " + xml.ToString());
			}
			// ToBoolean works on the raw text. Which spellings it accepts, and what it does with
			// anything else, is up to that extension.
			bool val = xml.Value.ToBoolean();
			return val ? Boolean.True : Boolean.False;
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Date.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Date.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;date&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsDate(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "date";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Date.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <date>unspecifiedMonth January The 3d dayOfWeek</date>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Date" /> that was populated.
		/// </returns>
		public static Date ToDate(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsDate(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <date> element: " + xml.ToString());
			}

			// Parsing of the date text is handed entirely to the string extension. This method
			// only checks the wrapper element.
			return xml.Value.ToDate();
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Double.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Double.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;double&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsDouble(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "double";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Double.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <double>0</double>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Double" /> that was populated.
		/// </returns>
		public static Double ToDouble(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsDouble(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <double> element: " + xml.ToString());
			}
			double val = xml.Value.ToDouble();

			return new Double(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Enum Member.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Enum Member.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;enum&gt; (i.e. &lt;enum set="set"&gt;)
		/// and is not null, false otherwise.
		/// </returns>
		public static bool IsEnumMember(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "enum";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Enum Member.
		/// </summary>
		/// <remarks>
		/// An example input (with their namespace omitted):
		/// 
		/// <![CDATA[
		/// <enum set="42">9</enum>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "EnumMember" /> that was populated.
		/// </returns>
		public static EnumMember ToEnumMember(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsEnumMember(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <snum> element: " + xml.ToString());
			}

			// Without "set", the member is parsed alone and the set stays null. With "set", the
			// set must parse before the member is read.
			string setString = xml.Attribute("set")?.Value; // This attribute is optional.
			string memberString = xml.Value;
			EnumSetId? set = null;
			// Member is an unsigned 32-bit value, so a negative or non-numeric member throws
			// FormatException on either branch.
			uint member;

			if (setString == null)
			{
				if (!memberString.TryToUInt32(out member))
				{
					throw new FormatException("Unable to parse the enum: " + memberString + ".");
				}
			}
			else
			{
				if (!EnumSetId.TryParse(setString, out EnumSetId tempSet))
				{
					throw new FormatException("Unable to parse the set as an EnumSetId: " + setString + ".");
				}
				set = tempSet;

				if (!memberString.TryToUInt32(out member))
				{
					throw new FormatException("Unable to parse the member as an uint: " + memberString + ".");
				}
			}

			return new EnumMember(set, member);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Float.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Float.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;float&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsFloat(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "float";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Float.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <float>0</float>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Float" /> that was populated.
		/// </returns>
		public static Float ToFloat(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsFloat(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <float> element: " + xml.ToString());
			}
			float val = xml.Value.ToFloat();

			return new Float(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Long.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Long.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;long&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsLong(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "long";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Long.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <long>0</long>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Long" /> that was populated.
		/// </returns>
		public static Long ToLong(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsLong(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <long> element: " + xml.ToString());
			}
			// <long> is read as a 32-bit signed int, not a 64-bit value.
			int val = xml.Value.ToInt32();

			return new Long(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents the null value.
		/// </summary>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>Returns true if the outermost element is named &lt;none/&gt; or has a nil
		/// attribute, false otherwise.</returns>
		public static bool IsNullDataType(this XElement xml)
		{
			// A null reference is reported as "not a null value" so that callers can test for null
			// first without an exception here.
			if (xml == null)
			{
				return false;
			}
			if (xml.Name.LocalName == "none")
			{
				return true;
			}
			// Any attribute with local name "nil", in any namespace and with any value, marks the
			// element as null. That includes nil="false".
			return xml.Attributes().Any(a => a.Name.LocalName == "nil");
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a NullDataType.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <none />
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Null" /> that was populated.
		/// </returns>
		public static Null ToNullDataType(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (!XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <none> element or a nil attribute: " + xml.ToString());
			}
			// Every null result is the same shared instance.
			return Null.Instance;
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an object identifier.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an object identifier.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;oid&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsOId(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "oid";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an OId.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <oid>20</oid>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "OId" /> that was populated.
		/// </returns>
		public static OId ToOId(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsOId(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <oid> element: " + xml.ToString());
			}

			// The object identifier must fit an unsigned 16-bit value, 0 to 65535. Anything larger
			// or negative throws.
			if (!xml.Value.TryToUInt16(out var val))
			{
				throw new FormatException("Unable to parse the object identifier: " + xml.Value + ".");
			}

			return new OId(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents an Octet String.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not an Octet String.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;hexBinary&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsOctetString(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "hexBinary";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as an Octet String.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <hexBinary>0123456789ABCDEF0123456789ABCDEF0123456789ABCDEF0123456789ABCDEF</hexBinary>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "OctetString" /> that was populated.
		/// </returns>
		public static OctetString ToOctetString(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsOctetString(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <hexBinary> element: " + xml.ToString());
			}

			return xml.Value.ToOctetString();
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Short.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Short.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;short&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsShort(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "short";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Short.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <short>0</short>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Short" /> that was populated.
		/// </returns>
		public static Short ToShort(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsShort(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <short> element: " + xml.ToString());
			}
			// ToInt16 limits the value to -32768 to 32767. What happens on overflow is up to that
			// extension.
			short val = xml.Value.ToInt16();

			return new Short(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a String.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a String.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;string&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsStringDataType(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "string";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a String.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <string>Hava a nice day.</string>
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "String" /> that was populated.
		/// </returns>
		public static String ToStringDataType(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsStringDataType(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <string> element: " + xml.ToString());
			}
			// The text is taken verbatim, with no trimming. An empty element gives an empty
			// string, not null.
			string val = xml.Value;

			return new String(val);
		}

		/// <summary>
		/// Checks if the given <see cref = "XElement" /> represents a Time.
		/// </summary>
		/// <remarks>
		/// A null data type XML element will be considered not a Time.
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> checked against.</param>
		/// <returns>
		/// Returns true if the outermost element is named &lt;time&gt; and is not null,
		/// false otherwise.
		/// </returns>
		public static bool IsTime(this XElement xml)
		{
			if (xml == null || XmlParsingExtensions.IsNullDataType(xml))
			{
				return false;
			}
			return xml.Name.LocalName == "time";
		}

		/// <summary>
		/// Parses the <see cref = "XElement" /> as a Time.
		/// </summary>
		/// <remarks>
		/// An example input (with its namespace omitted):
		/// 
		/// <![CDATA[
		/// <time unspecifiedHour anyMinute 34 56 78 />
		/// ]]>
		/// </remarks>
		/// <param name="xml">The <see cref = "XElement" /> given, populated by a NC.</param>
		/// <returns>
		/// The <see cref = "Time" /> that was populated.
		/// </returns>
		public static Time ToTime(this XElement xml)
		{
			if (xml == null)
			{
				throw new ArgumentNullException(nameof(xml), "The input XML cannot be null.");
			}
			if (XmlParsingExtensions.IsNullDataType(xml))
			{
				throw new FormatException("The input XML cannot represent a null value: " + xml.ToString());
			}
			if (!XmlParsingExtensions.IsTime(xml))
			{
				throw new FormatException("The given XML needs to have a single top-level <time> element: " + xml.ToString());
			}

			// Only the element text is read. Any attributes on <time> are ignored.
			return xml.Value.ToTime();
		}
	}
}
