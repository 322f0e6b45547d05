/*
 * Models a property description that holds at most one of several property kinds in Item, together
 * with a decimal category string, and moves it between XML, a compact binary snapshot and a BACnet
 * context-tagged encoding. XmlSerializer attributes describe the XML shape, while hand-written
 * ReadXml methods on uniqueProp, uniquePropArrayProp and uniquePropEnumProp walk an XmlReader
 * recursively, since an arrayProp may hold a nested uniqueProp. The binary Save/Restore pair
 * covers only the numeric kind, and Encode/Decode cover numeric, date, time and a bare category.
 * Numeric settings kept as strings (units, precision, enum set, sizes) are exposed through Has
 * flags and typed getters that fall back to UInt16.MaxValue when a string does not parse.
 */
using System;
using System.Linq;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <summary>
    /// Item holds one of the nine element types listed below, or null, and category is kept as text
    /// that is only parsed when Encode or AttributeCategory needs it.
    /// </summary>
    [System.Serializable]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class uniqueProp
    {
        /// <summary>
        /// XmlSerializer maps each child element name to the type given here, so on read Item
        /// becomes the matching object and on write the element name follows the runtime type of
        /// Item; only these nine types are mapped.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("numericProp", typeof(uniquePropNumericProp))]
        [System.Xml.Serialization.XmlElementAttribute("enumProp", typeof(uniquePropEnumProp))]
        [System.Xml.Serialization.XmlElementAttribute("bitsProp", typeof(uniquePropBitsProp))]
        [System.Xml.Serialization.XmlElementAttribute("stringProp", typeof(uniquePropStringProp))]
        [System.Xml.Serialization.XmlElementAttribute("arrayProp", typeof(uniquePropArrayProp))]
        [System.Xml.Serialization.XmlElementAttribute("listofProp", typeof(uniquePropListofProp))]
        [System.Xml.Serialization.XmlElementAttribute("structProp", typeof(uniquePropStructProp))]
        [System.Xml.Serialization.XmlElementAttribute("dateProp", typeof(uniquePropDateProp))]
        [System.Xml.Serialization.XmlElementAttribute("timeProp", typeof(uniquePropTimeProp))]
        public object Item;

        #region Enum
        /// <summary>
        /// Context tag numbers that select the choice in Encode and Decode; each value is also a
        /// case in Decode, so changing one changes the wire format in both directions. reservedTag
        /// is only ever read, never written.
        /// </summary>
        private const byte numericPropertyTag = 0;
        private const byte datePropertyTag = 1;
        private const byte timePropertyTag = 2;
        private const byte categoryTag = 3;
        private const byte reservedTag = 4;
        #endregion

        /// <summary>
        /// Serialized as an XML integer attribute but held as a string; DefaultValue "0" matches
        /// the initializer, so XmlSerializer leaves the attribute out when it is "0". Encode passes
        /// it to ushort.Parse when Item is not numeric, date or time, so then it must be a decimal
        /// from 0 to 65535.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        [System.ComponentModel.DefaultValueAttribute("0")]
        public string category = "0";

        /// <summary>
        /// Leaves Item null and category "0"; Restore and the category branch of Decode start from
        /// this.
        /// </summary>
        public uniqueProp() : base() { }
        /// <summary>
        /// Each typed constructor only sets Item and leaves category at "0"; Decode builds its tag
        /// 0 to 2 results through these.
        /// </summary>
        public uniqueProp(uniquePropNumericProp numericProp)
            : base()
        {
            this.Item = numericProp;
        }
        public uniqueProp(uniquePropDateProp dateProp)
            : base()
        {
            this.Item = dateProp;
        }
        public uniqueProp(uniquePropTimeProp timeProp)
            : base()
        {
            this.Item = timeProp;
        }

        /// <summary>
        /// Shared ready-made instances wrapping a date or time property with that type's defaults;
        /// every caller gets the same object, whose fields are public and writable.
        /// </summary>
        public static readonly uniqueProp DefaultTimeProp = new uniqueProp(new uniquePropTimeProp());
        public static readonly uniqueProp DefaultDateProp = new uniqueProp(new uniquePropDateProp());

        /// <summary>
        /// Writes a presence flag and, only when up carries a numeric property, that property's
        /// unit and precision. A null up, a null Item or any other Item type writes just false, and
        /// category is never written. Example: a numeric Item with unit "62" and no precision
        /// writes true, true, the string "62", false.
        /// </summary>
        public static void Save(uniqueProp up, System.IO.BinaryWriter writer)
        {
            if ((up != null) && (up.Item is uniquePropNumericProp))
            {
                writer.Write(true);
                (up.Item as uniquePropNumericProp).Save(writer);
            }
            else
            {
                writer.Write(false);
            }
        }

        /// <summary>
        /// Reads the layout Save produced, in the same order. A false flag yields null, so a saved
        /// date, time or category-only property comes back as null; a true flag yields a new
        /// uniqueProp whose category is the initializer's "0", because the category was not saved.
        /// </summary>
        public static uniqueProp Restore(System.IO.BinaryReader reader)
        {
            if (reader.ReadBoolean())
            {
                uniqueProp up = new uniqueProp();
                up.Item = new uniquePropNumericProp();
                (up.Item as uniquePropNumericProp).Restore(reader);
                return up;
            }

            return null;
        }

        #region IXmlSerializable Members

        /// <summary>
        /// Reads a uniqueProp element by hand: stores the category attribute (null when absent),
        /// then reads at most one child. Only arrayProp and enumProp children become Item; any
        /// other child, numericProp included, is skipped and Item keeps its previous value.
        /// </summary>
        public void ReadXml(System.Xml.XmlReader reader)
        {
            reader.MoveToContent();
            this.category = reader.GetAttribute("category");
            // IsEmptyElement must be captured before ReadStartElement, which moves past the start
            // tag; an empty uniqueProp element has no end tag, so ReadEndElement is only called
            // for the non-empty form.
            bool isEmptyElement = reader.IsEmptyElement;
            reader.ReadStartElement("uniqueProp");
            if (!isEmptyElement)
            {
                // IsStartElement first skips whitespace and comments; if the next content is not
                // an element, no child is read and control goes straight to the end tag.
                if (reader.IsStartElement())
                {
                    switch (reader.LocalName)
                    {
                        case "arrayProp":
                            uniquePropArrayProp _arrayProp = new uniquePropArrayProp();
                            // Each child reader consumes its own element through its end tag, as
                            // does Skip below, so after the switch only this element's end tag
                            // remains to be read.
                            _arrayProp.ReadXml(reader);
                            this.Item = _arrayProp;
                            break;
                        case "enumProp":
                            uniquePropEnumProp enumProp = new uniquePropEnumProp();
                            enumProp.ReadXml(reader);
                            this.Item = enumProp;
                            break;
                        default:
                            // Skip moves past the whole unrecognised child, including all of its
                            // descendants.
                            reader.Skip();
                            break;
                    }
                }

                reader.ReadEndElement();
            }
        }

        /// <summary>
        /// Two nulls are equal and one null is not. For numeric, date and time Items the result
        /// comes from that type's Compare alone and category is ignored; for any other Item type,
        /// such as arrayProp or enumProp, only the category strings are compared and the Item
        /// contents are not looked at. Example: two arrayProp Items with different sizes but
        /// category "2" on both compare equal.
        /// </summary>
        public static bool Compare(uniqueProp prop1, uniqueProp prop2)
        {
            if ((prop1 == null) && (prop2 == null))
            {
                return true;
            }

            if ((prop1 == null) || (prop2 == null))
            {
                return false;
            }

            if (prop1.Item == null || prop2.Item == null)
            {
                // Reached when at least one Item is null, so this is true only when both are null
                // and the categories match.
                return (prop1.Item == prop2.Item) && (prop1.category == prop2.category);
            }

            // Different runtime types are never equal, and this check also means the casts in the
            // branches below cannot fail.
            if (prop1.Item.GetType() != prop2.Item.GetType())
            {
                return false;
            }

            if (prop1.Item is uniquePropNumericProp)
            {
                return uniquePropNumericProp.Compare((uniquePropNumericProp)prop1.Item,
                    (uniquePropNumericProp)prop2.Item);
            }
            else if (prop1.Item is uniquePropDateProp)
            {
                return SolreTra.GarvevexIII.CoreXmlDatatypes.uniquePropDateProp.Compare(
                    (SolreTra.GarvevexIII.CoreXmlDatatypes.uniquePropDateProp)prop1.Item,
                    (SolreTra.GarvevexIII.CoreXmlDatatypes.uniquePropDateProp)prop2.Item);
            }
            else if (prop1.Item is uniquePropTimeProp)
            {
                return SolreTra.GarvevexIII.CoreXmlDatatypes.uniquePropTimeProp.Compare(
                    (SolreTra.GarvevexIII.CoreXmlDatatypes.uniquePropTimeProp)prop1.Item,
                    (SolreTra.GarvevexIII.CoreXmlDatatypes.uniquePropTimeProp)prop2.Item);
            }

            return (prop1.category == prop2.category);
        }
        #endregion

        #region Encode
        /// <summary>
        /// Writes exactly one choice: a numeric, date or time Item is wrapped in an opening and
        /// closing context tag 0, 1 or 2 around its own encoding; anything else, including a null,
        /// arrayProp or enumProp Item, is written as the category enumerated under context tag 3.
        /// ushort.Parse throws when category is null or not a decimal from 0 to 65535.
        /// </summary>
        public void Encode(global::SolreTra.Garvevex.BACnet.BACnetWriter writer)
        {
            if (this.Item is uniquePropNumericProp)
            {
                uniquePropNumericProp numericProperty = (uniquePropNumericProp)this.Item;
                writer.WriteOpenCS(numericPropertyTag);
                numericProperty.Encode(writer);
                writer.WriteCloseCS(numericPropertyTag);
            }
            else if (this.Item is uniquePropDateProp)
            {
                uniquePropDateProp dateProperty = (uniquePropDateProp)this.Item;
                writer.WriteOpenCS(datePropertyTag);
                dateProperty.Encode(writer);
                writer.WriteCloseCS(datePropertyTag);
            }
            else if (this.Item is uniquePropTimeProp)
            {
                uniquePropTimeProp timeProperty = (uniquePropTimeProp)this.Item;
                writer.WriteOpenCS(timePropertyTag);
                timeProperty.Encode(writer);
                writer.WriteCloseCS(timePropertyTag);
            }
            else
            {
                writer.WriteEnumCS(ushort.Parse(this.category), categoryTag);
            }
        }
        #endregion

        #region Decode
        /// <summary>
        /// Peeks at the next context tag without consuming it and dispatches on it, mirroring
        /// Encode. Tags 0 to 2 read the open tag, the inner property and the matching close tag;
        /// tag 3 yields an Item-less uniqueProp whose category is the decimal text of the
        /// enumerated value, so 7 becomes "7". Tag 4 is read and discarded, so the method returns
        /// null; any other tag throws ArgumentException.
        /// </summary>
        public static uniqueProp Decode(global::SolreTra.Garvevex.BACnet.BACnetReader reader)
        {
            uniqueProp uniqueProperty = null;

            byte tagNumber = reader.PeekAtTagNumberCS();

            switch (tagNumber)
            {
                case numericPropertyTag:
                    reader.ReadOpenTag(numericPropertyTag);
                    uniquePropNumericProp numericProperty = uniquePropNumericProp.Decode(reader);
                    reader.ReadCloseTag(numericPropertyTag);
                    uniqueProperty = new uniqueProp(numericProperty);
                    break;
                case datePropertyTag:
                    reader.ReadOpenTag(datePropertyTag);
                    uniquePropDateProp dateProperty = uniquePropDateProp.Decode(reader);
                    reader.ReadCloseTag(datePropertyTag);
                    uniqueProperty = new uniqueProp(dateProperty);
                    break;
                case timePropertyTag:
                    reader.ReadOpenTag(timePropertyTag);
                    uniquePropTimeProp timeProperty = uniquePropTimeProp.Decode(reader);
                    reader.ReadCloseTag(timePropertyTag);
                    uniqueProperty = new uniqueProp(timeProperty);
                    break;
                case categoryTag:
                    // Item stays null, which is the shape Encode writes back under categoryTag.
                    uniqueProperty = new uniqueProp();
                    ushort enumProperty = reader.ReadEnum16CS(categoryTag);
                    uniqueProperty.category = enumProperty.ToString();
                    break;
                case reservedTag: // Unsupported property, ignore for now.
                    reader.ReadAnyCS(reservedTag);
                    break;
                default:
                    throw new System.ArgumentException("Invalid uniqueProp in Audit Data");
            }

            return uniqueProperty;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Helper property allow users to never have to know about the raw strings in the file.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public SolreTra.Garvevex.AttributeCategory AttributeCategory
        {
            // Hands the raw category text, ushort.Parse as the parser and
            // AttributeCategory.CurrentValue as the third argument to Enumeration.Parse, so the
            // result for an unparsable category is whatever that method returns.
            get
            {
                return SolreTra.Garvevex.Enumeration.Parse(category, ushort.Parse,
                    SolreTra.Garvevex.AttributeCategory.CurrentValue);
            }
        }
        #endregion
    }

    /// <summary>
    /// Describes an array-valued property: the element description in uniqueProp, the element count
    /// in size and the element data type in type. Because the nested uniqueProp may itself hold
    /// another arrayProp, reading recurses for nested arrays.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("arrayProp")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropArrayProp
    {
        public uniqueProp uniqueProp;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "nonNegativeInteger")]
        public string size;

        [System.Xml.Serialization.XmlAttributeAttribute]
        public uniquePropArrayPropType type;

        /// <summary>
        /// Follows the XmlSerializer Specified pattern: when false, XmlSerializer does not write
        /// the type attribute, and on deserialization it reports whether the attribute was present.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute]
        public bool typeSpecified;

        #region IXmlSerializable Members

        /// <summary>
        /// Reads size as raw text and requires a type attribute: Parse throws ArgumentNullException
        /// when it is missing and ArgumentException for an unknown name. A child named uniqueProp
        /// is read through uniqueProp.ReadXml, which consumes it through its end tag before this
        /// element's end tag is read.
        /// </summary>
        public void ReadXml(System.Xml.XmlReader reader)
        {
            reader.MoveToContent();
            this.size = reader.GetAttribute("size");
            this.type = uniquePropArrayPropTypeHelper.Parse(reader.GetAttribute("type"));
            // Captured before ReadStartElement for the same reason as in uniqueProp.ReadXml: an
            // empty arrayProp element has no end tag to read.
            bool isEmptyElement = reader.IsEmptyElement;
            reader.ReadStartElement("arrayProp");
            if (!isEmptyElement)
            {
                if (reader.IsStartElement("uniqueProp"))
                {
                    uniqueProp _uniqueProp = new uniqueProp();
                    _uniqueProp.ReadXml(reader);
                    this.uniqueProp = _uniqueProp;
                }

                reader.ReadEndElement();
            }
        }

        #endregion

    }

    /// <summary>
    /// Maps the XML type names used by arrayProp to uniquePropArrayPropType values and classifies
    /// those values.
    /// </summary>
    public class uniquePropArrayPropTypeHelper
    {
        public static uniquePropArrayPropType Parse(string type)
        {
            if (type == null)
                throw new ArgumentNullException("type");

            switch (type)
            {
                case "none": return uniquePropArrayPropType.none;
                case "boolean": return uniquePropArrayPropType.boolean;
                case "unsignedLong": return uniquePropArrayPropType.unsignedLong;
                case "long": return uniquePropArrayPropType.@long;
                case "float": return uniquePropArrayPropType.@float;
                case "double": return uniquePropArrayPropType.@double;
                case "hexBinary": return uniquePropArrayPropType.hexBinary;
                case "string": return uniquePropArrayPropType.@string;
                case "bits": return uniquePropArrayPropType.bits;
                case "enum": return uniquePropArrayPropType.@enum;
                case "date": return uniquePropArrayPropType.date;
                case "time": return uniquePropArrayPropType.time;
                case "BACoid": return uniquePropArrayPropType.BACoid;
                case "unsignedByte": return uniquePropArrayPropType.unsignedByte;
                case "short": return uniquePropArrayPropType.@short;
                case "unsignedShort": return uniquePropArrayPropType.unsignedShort;
                case "oid": return uniquePropArrayPropType.oid;
                case "list": return uniquePropArrayPropType.list;
                case "listof": return uniquePropArrayPropType.listof;
                case "array": return uniquePropArrayPropType.array;
                case "struct": return uniquePropArrayPropType.@struct;
                case "objref": return uniquePropArrayPropType.objref;
                case "attrref": return uniquePropArrayPropType.attrref;
                case "numeric": return uniquePropArrayPropType.numeric;
                default: throw new ArgumentException("The value " + type + " was not found in uniquePropArrayPropType", "type");
            }
        }

        /// <summary>
        /// Returns true for thirteen values: boolean, unsignedLong, long, float, double, string,
        /// enum, date, time, unsignedByte, short, unsignedShort and array. Every other value, among
        /// them none, hexBinary, bits, BACoid, oid, list, listof, struct, objref, attrref and
        /// numeric, returns false.
        /// </summary>
        public static bool IsBasicServicesType(uniquePropArrayPropType dataType)
        {
            switch (dataType)
            {
                case uniquePropArrayPropType.boolean:
                case uniquePropArrayPropType.unsignedLong:
                case uniquePropArrayPropType.@long:
                case uniquePropArrayPropType.@float:
                case uniquePropArrayPropType.@double:
                case uniquePropArrayPropType.@string:
                case uniquePropArrayPropType.@enum:
                case uniquePropArrayPropType.date:
                case uniquePropArrayPropType.time:
                case uniquePropArrayPropType.unsignedByte:
                case uniquePropArrayPropType.@short:
                case uniquePropArrayPropType.unsignedShort:
                case uniquePropArrayPropType.array:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// Date display options held as eight independent booleans that can also be read as a DateFlags
    /// bit set; the initializers give year, month and day of month displayed, day of week hidden,
    /// and only the day of week allowed to be absent.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropDateProp
    {
        #region Constructor
        public uniquePropDateProp()
            : base()
        {
        }

        /// <summary>
        /// Splits a DateFlags value into the eight booleans, one flag each; a flag present in the
        /// argument becomes true and every other field becomes false, overriding the field
        /// initializers.
        /// </summary>
        public uniquePropDateProp(global::SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags flags)
            : this((flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayYear) != 0,
                    (flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayMonth) != 0,
                    (flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayDayMonth) != 0,
                    (flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayDayWeek) != 0,
                    (flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoYear) != 0,
                    (flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoMonth) != 0,
                    (flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoDayMonth) != 0,
                    (flags & SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoDayWeek) != 0)
        {
        }

        /// <summary>
        /// Callable only inside the class; Decode uses it to set all eight values at once.
        /// </summary>
        private uniquePropDateProp(bool displayYear, bool displayMonth, bool displayDayMonth, bool displayDayWeek,
            bool allowNoYear, bool allowNoMonth, bool allowNoDayMonth, bool allowNoDayWeek)
        {
            this.displayYear = displayYear;
            this.displayMonth = displayMonth;
            this.displayDayMonth = displayDayMonth;
            this.displayDayWeek = displayDayWeek;
            this.allowNoYear = allowNoYear;
            this.allowNoMonth = allowNoMonth;
            this.allowNoDayMonth = allowNoDayMonth;
            this.allowNoDayWeek = allowNoDayWeek;
        }
        #endregion

        /// <summary>
        /// Each DefaultValue matches its field initializer, so XmlSerializer omits an attribute
        /// whose value equals its default; changing one without the other changes what is written.
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(true)]
        public bool displayYear = true;

        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(true)]
        public bool displayMonth = true;

        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(true)]
        public bool displayDayMonth = true;

        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool displayDayWeek;

        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool allowNoYear;

        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool allowNoMonth;

        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool allowNoDayMonth;

        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(true)]
        public bool allowNoDayWeek = true;

        #region Helper Members
        [System.Xml.Serialization.XmlIgnore]
        public SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags DateFlags
        {
            get
            {
                // Starts from no bits and ORs in one flag per true field, so the result depends
                // only on the eight booleans.
                DateFlags dateFlags = (DateFlags)0;
                if (this.displayYear)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayYear;
                }
                if (this.displayMonth)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayMonth;
                }
                if (this.displayDayMonth)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayDayMonth;
                }
                if (this.displayDayWeek)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.DisplayDayWeek;
                }
                if (this.allowNoYear)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoYear;
                }
                if (this.allowNoMonth)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoMonth;
                }
                if (this.allowNoDayMonth)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoDayMonth;
                }
                if (this.allowNoDayWeek)
                {
                    dateFlags |= SolreTra.GarvevexIII.CoreXmlDatatypes.DateFlags.AllowNoDayWeek;
                }

                return dateFlags;
            }
        }

        /// <summary>
        /// Equal only when all eight booleans match; neither argument may be null, which
        /// uniqueProp.Compare guarantees by handling null Items before calling here.
        /// </summary>
        public static bool Compare(uniquePropDateProp prop1, uniquePropDateProp prop2)
        {
            return ((prop1.displayYear == prop2.displayYear) &&
                    (prop1.displayMonth == prop2.displayMonth) &&
                    (prop1.displayDayMonth == prop2.displayDayMonth) &&
                    (prop1.displayDayWeek == prop2.displayDayWeek) &&
                    (prop1.allowNoYear == prop2.allowNoYear) &&
                    (prop1.allowNoMonth == prop2.allowNoMonth) &&
                    (prop1.allowNoDayMonth == prop2.allowNoDayMonth) &&
                    (prop1.allowNoDayWeek == prop2.allowNoDayWeek));
        }
        #endregion

        #region Encode
        /// <summary>
        /// The cast to byte keeps only the low eight bits of the DateFlags value for the BitString.
        /// </summary>
        public SolreTra.Garvevex.BACnet.BitString ToBitString()
        {
            return new SolreTra.Garvevex.BACnet.BitString((byte)this.DateFlags);
        }

        /// <summary>
        /// Writes the eight booleans as application-tagged values in a fixed order; Decode reads
        /// them back positionally, so the two lists must change together.
        /// </summary>
        public void Encode(global::SolreTra.Garvevex.BACnet.BACnetWriter writer)
        {
            writer.WriteBooleanAP(displayYear);
            writer.WriteBooleanAP(displayMonth);
            writer.WriteBooleanAP(displayDayMonth);
            writer.WriteBooleanAP(displayDayWeek);
            writer.WriteBooleanAP(allowNoYear);
            writer.WriteBooleanAP(allowNoMonth);
            writer.WriteBooleanAP(allowNoDayMonth);
            writer.WriteBooleanAP(allowNoDayWeek);
        }
        #endregion

        #region Decode
        /// <summary>
        /// Reads eight application booleans by position: the first is displayYear and the eighth
        /// allowNoDayWeek, matching the order Encode writes.
        /// </summary>
        public static uniquePropDateProp Decode(global::SolreTra.Garvevex.BACnet.BACnetReader reader)
        {
            bool displayYear = reader.ReadBooleanAP();
            bool displayMonth = reader.ReadBooleanAP();
            bool displayDayMonth = reader.ReadBooleanAP();
            bool displayDayWeek = reader.ReadBooleanAP();
            bool allowNoYear = reader.ReadBooleanAP();
            bool allowNoMonth = reader.ReadBooleanAP();
            bool allowNoDayMonth = reader.ReadBooleanAP();
            bool allowNoDayWeek = reader.ReadBooleanAP();

            return new uniquePropDateProp(displayYear, displayMonth, displayDayMonth, displayDayWeek, allowNoYear,
                allowNoMonth, allowNoDayMonth, allowNoDayWeek);
        }
        #endregion
    }

    /// <summary>
    /// Enumerated property description; every numeric setting is kept as raw attribute text and
    /// parsed on demand by the properties below.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("enumProp")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropEnumProp
    {
        /// <summary>
        /// Filled only by XmlSerializer; ReadXml does not read child content, so it leaves this
        /// field as it was.
        /// </summary>
        public dictionary dictionary;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string sizePropId;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string size;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string setPropId;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string @set;

        #region Constants
        /// <summary>
        /// Sentinel returned by EnumSetSize when size does not parse.
        /// </summary>
        public const ushort UnknownEnumSetSize = UInt16.MaxValue;
        #endregion

        #region IXmlSerializable Members
        /// <summary>
        /// Copies the four attributes as raw strings, each null when absent, and then Skip moves
        /// past the whole element, children included, leaving the reader after its end tag.
        /// </summary>
        public void ReadXml(System.Xml.XmlReader reader)
        {
            reader.MoveToContent();
            this.size = reader.GetAttribute("size");
            this.set = reader.GetAttribute("set");
            this.sizePropId = reader.GetAttribute("sizePropId");
            this.setPropId = reader.GetAttribute("setPropId");
            reader.Skip();
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// The constant used to indicate an unknown <see cref="SolreTra.GarvevexIII.Constants.EnumSets"/> (65535).
        /// </summary>
        public static SolreTra.GarvevexIII.Constants.EnumSets UnknownEnumSet
        {
            get { return (SolreTra.GarvevexIII.Constants.EnumSets)UInt16.MaxValue; }
        }

        /// <summary>
        /// Flag to indicate if the <see cref="EnumSet"/> has been set. This is needed because the <see cref="EnumSet"/> property has
        /// a default value of <see cref="UnknownEnumSet"/> (65535).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool HasEnumSet
        {
            get { return SolreTra.Garvevex.StringValue.IsParsableToUInt16(@set); }
        }

        /// <summary>
        /// The <see cref="SolreTra.GarvevexIII.Constants.EnumSets"/> of this property. If <see cref="HasEnumSet"/> is <c>false</c>, this value will be
        /// defaulted to <see cref="UnknownEnumSet"/> (65535).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public SolreTra.GarvevexIII.Constants.EnumSets EnumSet
        {
            get
            {
                UInt16 enumSet;
                // For set "12" the result is EnumSets value 12; for null or text that
                // TryParseToUInt16 rejects it is UnknownEnumSet.
                if (!SolreTra.Garvevex.StringValue.TryParseToUInt16(this.@set, out enumSet))
                {
                    return UnknownEnumSet;
                }

                return (SolreTra.GarvevexIII.Constants.EnumSets)enumSet;
            }
        }

        /// <summary>
        /// Flag to indicate if the <see cref="EnumSetSize"/> has been set. This is needed because the <see cref="EnumSetSize"/> property
        /// has a default value of <see cref="UnknownEnumSetSize"/> (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool HasEnumSetSize
        {
            get { return SolreTra.Garvevex.StringValue.IsParsableToUInt16(this.size); }
        }

        /// <summary>
        /// The <see cref="SolreTra.GarvevexIII.Constants.EnumSets"/> size of this property.
        /// If <see cref="HasEnumSetSize"/> is <c>false</c>, this value will be defaulted to <see cref="UnknownEnumSetSize"/> (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public System.UInt16 EnumSetSize
        {
            get
            {
                UInt16 enumSetSize;
                // For size "8" the result is 8; for null or text that TryParseToUInt16 rejects it
                // is UnknownEnumSetSize.
                if (!SolreTra.Garvevex.StringValue.TryParseToUInt16(this.size, out enumSetSize))
                {
                    return UnknownEnumSetSize;
                }

                return enumSetSize;
            }
        }
        #endregion
    }

    /// <summary>
    /// Numeric property description: optional unit and display precision, each null when absent,
    /// plus range and cov, which take no part in Compare, Save, Restore or Encode.
    /// </summary>
    [System.Serializable]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropNumericProp
    {
        #region Enum
        /// <summary>
        /// Context tags nested inside the numericPropertyTag open and close pair of uniqueProp;
        /// unit must precede precision on the wire because Decode only looks for precision after
        /// the unit.
        /// </summary>
        private const byte unitTag = 1;
        private const byte precisionTag = 2;
        #endregion

        #region Constructor
        public uniquePropNumericProp()
            : base()
        {
        }
        #endregion

        public uniquePropNumericPropRange range;
        public uniquePropNumericPropUnit unit;
        public uniquePropNumericPropCov cov;
        public uniquePropNumericPropPrecision precision;

        /// <summary>
        /// UInt16.MaxValue means absent, and that argument leaves its field null. Example: (62,
        /// 65535) creates a unit with value "62" and no precision.
        /// </summary>
        public uniquePropNumericProp(ushort unit, ushort precision)
            : base()
        {
            if (unit != UInt16.MaxValue)
            {
                this.unit = new uniquePropNumericPropUnit(unit);
            }

            if (precision != UInt16.MaxValue)
            {
                this.precision = new uniquePropNumericPropPrecision(precision);
            }
        }

        /// <summary>
        /// Two null parts count as equal and one null part as unequal; when both are present their
        /// Value fields, the XML text content, are compared. Neither argument may be null.
        /// </summary>
        public static bool Compare(uniquePropNumericProp prop1, uniquePropNumericProp prop2)
        {
            if ((prop1.unit == null) || (prop2.unit == null))
            {
                if (prop1.unit != prop2.unit)
                {
                    return false;
                }
            }
            else
            {
                if (prop1.unit.Value != prop2.unit.Value)
                {
                    return false;
                }
            }

            if ((prop1.precision == null) || (prop2.precision == null))
            {
                if (prop1.precision != prop2.precision)
                {
                    return false;
                }
            }
            else
            {
                if (prop1.precision.Value != prop2.precision.Value)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Layout is unit then precision, each written as a presence flag plus the value string;
        /// Restore reads them in the same order.
        /// </summary>
        public void Save(System.IO.BinaryWriter writer)
        {
            uniquePropNumericPropUnit.Save(this.unit, writer);

            uniquePropNumericPropPrecision.Save(this.precision, writer);
        }

        public void Restore(System.IO.BinaryReader reader)
        {
            this.unit = uniquePropNumericPropUnit.Restore(reader);
            this.precision = uniquePropNumericPropPrecision.Restore(reader);
        }

        #region Encode
        /// <summary>
        /// Writes each present part as an enumerated value under its context tag, unit before
        /// precision; ushort.Parse throws if that value is null or not a decimal from 0 to 65535.
        /// With neither part present nothing is written between the surrounding open and close
        /// tags.
        /// </summary>
        public void Encode(global::SolreTra.Garvevex.BACnet.BACnetWriter writer)
        {
            if (this.unit != null)
            {
                writer.WriteEnumCS(ushort.Parse(this.unit.value), unitTag);
            }

            if (this.precision != null)
            {
                writer.WriteEnumCS(ushort.Parse(this.precision.value), precisionTag);
            }
        }
        #endregion

        #region Decode
        /// <summary>
        /// Peeks without consuming. If the next tag is neither unit nor precision, for example the
        /// closing tag of the enclosing numeric property, an empty property with both parts null is
        /// returned. Otherwise unit is read only when it comes first, then precision if it follows;
        /// example: a lone tag 2 leaves unitId at 65535 and reads precision, so unit stays null.
        /// </summary>
        public static uniquePropNumericProp Decode(global::SolreTra.Garvevex.BACnet.BACnetReader reader)
        {
            UInt16 unitId = UInt16.MaxValue;
            UInt16 precisionId = UInt16.MaxValue;
            uniquePropNumericProp numericProperty = new uniquePropNumericProp();
            byte tagNumber = reader.PeekAtTagNumberCS();
            if ((tagNumber == unitTag) || (tagNumber == precisionTag))
            {
                if (tagNumber == unitTag)
                {
                    unitId = reader.ReadEnum16CS(unitTag);
                }

                if (reader.PeekAtTagNumberCS() == precisionTag)
                {
                    precisionId = reader.ReadEnum16CS(precisionTag);
                }

                // Values not read keep UInt16.MaxValue, which the constructor treats as absent.
                numericProperty = new uniquePropNumericProp(unitId, precisionId);
            }

            return numericProperty;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Flag to indicate if the <see cref="Units"/> have been set. This is needed because the <see cref="Units"/> property has
        /// a default value of <see cref="uniquePropNumericPropUnit.UnknownUnits"/> (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool HasUnits
        {
            get { return ((this.unit != null) && this.unit.HasUnits); }
        }

        /// <summary>
        /// The <see cref="Units"/> for this <see cref="uniquePropNumericProp"/>. If <see cref="HasUnits"/> is <c>false</c>,
        /// this value will be defaulted to <see cref="uniquePropNumericPropUnit.UnknownUnits"/> (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public SolreTra.Garvevex.Units Units
        {
            get 
            {
                // A missing unit element yields the same UnknownUnits value as an unparsable one.
                if (this.unit == null)
                {
                    return uniquePropNumericPropUnit.UnknownUnits;
                }

                return this.unit.Units;
            }
        }

        /// <summary>
        /// True only when a precision element exists and that element reports HasDisplayPrecision.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool HasDisplayPrecision
        {
            get { return ((this.precision != null) && this.precision.HasDisplayPrecision); }
        }

        [System.Xml.Serialization.XmlIgnore]
        public SolreTra.Garvevex.DisplayPrecision DisplayPrecision
        {
            // Falls back to UnknownDisplayPrecision when no precision element exists; otherwise
            // the element's own parsing and fallback apply.
            get 
            {
                if (this.precision == null)
                {
                    return uniquePropNumericPropPrecision.UnknownDisplayPrecision;
                }

                return this.precision.DisplayPrecision; 
            }
        }
        #endregion
    }

    /// <summary>
    /// Display precision element: value is the integer attribute used by Save, Encode and
    /// DisplayPrecision, while Value holds the element's text content, which among these classes
    /// only uniquePropNumericProp.Compare reads.
    /// </summary>
    [System.Serializable]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropNumericPropPrecision
    {
        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string propId;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string value;

        [System.Xml.Serialization.XmlTextAttribute]
        public string Value;

        #region Constructors
        public uniquePropNumericPropPrecision()
            : base()
        {  
        }

        /// <summary>
        /// Stores the number as decimal text, so 3 becomes "3".
        /// </summary>
        public uniquePropNumericPropPrecision(UInt16 precisionId)
            : base()
        {
            this.value = System.Convert.ToString(precisionId);
        }
        #endregion

        /// <summary>
        /// Writes false for null, otherwise true followed by value through
        /// CoreXmlDataTypeUtility.SaveString; propId and Value are not written.
        /// </summary>
        public static void Save(uniquePropNumericPropPrecision upnpp, System.IO.BinaryWriter writer)
        {
            if (upnpp != null)
            {
                writer.Write(true);
                CoreXmlDataTypeUtility.SaveString(upnpp.value, writer);
            }
            else
            {
                writer.Write(false);
            }
        }

        /// <summary>
        /// Mirrors Save: the restored object has only value set, so its propId and Value are null.
        /// </summary>
        public static uniquePropNumericPropPrecision Restore(System.IO.BinaryReader reader)
        {
            if (reader.ReadBoolean())
            {
                return new uniquePropNumericPropPrecision()
                {
                    value = CoreXmlDataTypeUtility.RestoreString(reader)
                };
            }

            return null;
        }

        #region Public Properties
        /// <summary>
        /// The value used when no display precision has been set (UInt16.MaxValue).
        /// </summary>
        public static SolreTra.Garvevex.DisplayPrecision UnknownDisplayPrecision
        {
            get { return (SolreTra.Garvevex.DisplayPrecision)UInt16.MaxValue; }
        }

        /// <summary>
        /// Flag to indicate if the <see cref="DisplayPrecision"/> have been set. This is needed because the <see cref="DisplayPrecision"/>
        /// property has a default value of <see cref="uniquePropNumericPropPrecision.UnknownDisplayPrecision"/>
        /// (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool HasDisplayPrecision
        { 
            get { return SolreTra.Garvevex.StringValue.IsParsableToUInt16(this.value); }
        }

        /// <summary>
        /// The display precision for this <see cref="uniquePropNumericPropPrecision"/>. If <see cref="HasDisplayPrecision"/>
        /// is <c>false</c>, this value will be defaulted to <see cref="uniquePropNumericPropPrecision.UnknownDisplayPrecision"/>
        /// (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public SolreTra.Garvevex.DisplayPrecision DisplayPrecision
        {
            get
            {
                UInt16 displayPrecision;
                // For value "2" this returns DisplayPrecision 2; null or text that
                // TryParseToUInt16 rejects gives UnknownDisplayPrecision.
                if (!SolreTra.Garvevex.StringValue.TryParseToUInt16(this.value, out displayPrecision))
                {
                    return UnknownDisplayPrecision;
                }

                return (SolreTra.Garvevex.DisplayPrecision)displayPrecision;
            }
        }
        #endregion
    }

    /// <summary>
    /// Units element with the same layout and rules as uniquePropNumericPropPrecision: value drives
    /// Save, Encode and Units, and Value holds the text content read by
    /// uniquePropNumericProp.Compare.
    /// </summary>
    [System.Serializable]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropNumericPropUnit
    {
        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string propId;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "integer")]
        public string value;

        [System.Xml.Serialization.XmlTextAttribute]
        public string Value;

        #region Constructors
        public uniquePropNumericPropUnit()
            : base()
        {
        }

        /// <summary>
        /// Stores the unit number as decimal text, so 62 becomes "62".
        /// </summary>
        public uniquePropNumericPropUnit(UInt16 unitId)
            : base()
        {
            this.value = System.Convert.ToString(unitId);
        }
        #endregion

        /// <summary>
        /// Same presence-flag layout as uniquePropNumericPropPrecision.Save: false for null,
        /// otherwise true and then the value string.
        /// </summary>
        public static void Save(uniquePropNumericPropUnit upnpu, System.IO.BinaryWriter writer)
        {
            if (upnpu != null)
            {
                writer.Write(true);
                CoreXmlDataTypeUtility.SaveString(upnpu.value, writer);
            }
            else
            {
                writer.Write(false);
            }
        }

        /// <summary>
        /// Mirrors Save: only value is restored, leaving propId and Value null.
        /// </summary>
        public static uniquePropNumericPropUnit Restore(System.IO.BinaryReader reader)
        {
            if (reader.ReadBoolean())
            {
                return new uniquePropNumericPropUnit()
                {
                    value = CoreXmlDataTypeUtility.RestoreString(reader)
                };
            }

            return null;
        }

        #region Public Properties
        /// <summary>
        /// The value used when no units have been set (UInt16.MaxValue).
        /// </summary>
        public static SolreTra.Garvevex.Units UnknownUnits
        {
            get { return (SolreTra.Garvevex.Units)UInt16.MaxValue; }
        }

        /// <summary>
        /// Flag to indicate if the <see cref="Units"/> have been set. This is needed because the <see cref="Units"/> property has
        /// a default value of <see cref="UnknownUnits"/> (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool HasUnits
        {
            get { return SolreTra.Garvevex.StringValue.IsParsableToUInt16(this.value); }
        }

        /// <summary>
        /// The units for this <see cref="uniquePropNumericPropUnit"/>. If <see cref="HasUnits"/>
        /// is <c>false</c>, this value will be defaulted to <see cref="UnknownUnits"/> (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public SolreTra.Garvevex.Units Units
        {
            get
            {
                UInt16 units;
                // For value "62" this returns Units 62; null or text that TryParseToUInt16 rejects
                // gives UnknownUnits.
                if (!SolreTra.Garvevex.StringValue.TryParseToUInt16(this.value, out units))
                {
                    return UnknownUnits;
                }

                return (SolreTra.Garvevex.Units)units;
            }
        }
        #endregion
    }

    #region uniquePropStringProp
    /// <summary>
    /// String property description whose size attribute, kept as text, gives the maximum length
    /// through MaxLength.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropStringProp
    {
        #region Constants
        public const UInt16 UnknownMaxLength = UInt16.MaxValue;
        #endregion

        [System.Xml.Serialization.XmlAttributeAttribute(DataType = "nonNegativeInteger")]
        public string size;

        #region Public Properties
        /// <summary>
        /// Flag to indicate if the <see cref="MaxLength"/> has been set. This is needed because the <see cref="MaxLength"/>
        /// property has a default value of <see cref="UnknownMaxLength"/> (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool HasMaxLength
        {
            get { return SolreTra.Garvevex.StringValue.IsParsableToUInt16(this.size); }
        }

        /// <summary>
        /// The <see cref="UInt16"/> setting what the maximum length of the attribute can be.
        /// If <see cref="HasMaxLength"/> is <c>false</c>, this value will be defaulted to <see cref="UnknownMaxLength"/>
        /// (UInt16.MaxValue).
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public UInt16 MaxLength
        {
            get
            {
                UInt16 size;
                // Example: size "40" gives 40; a null size or text that TryParseToUInt16 rejects
                // gives UnknownMaxLength, so callers check HasMaxLength to tell an unset size from
                // one that reads 65535.
                if (!SolreTra.Garvevex.StringValue.TryParseToUInt16(this.size, out size))
                {
                    return UnknownMaxLength;
                }

                return size;
            }
        }
        #endregion
    }
    #endregion
}
