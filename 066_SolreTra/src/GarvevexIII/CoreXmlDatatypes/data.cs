/*
 * Holds one typed property value, an optional uniqueProp qualifier and a propId, and moves them
 * between four forms: XML through the XmlSerializer attributes or the hand-written ReadXml, a
 * binary form through Save and Restore, and BACnet context-tagged encoding through Encode and
 * Decode. ValueElementName is the kind tag that each form uses to decide how Value is written,
 * read and cast, so the CLR object in Value must suit that kind. The same kind can hold different
 * CLR types depending on the path: FromUInt32 stores a string under unsignedLong, while Decode
 * stores a byte under unsignedByte. The To... accessors check the kind first and throw
 * InvalidCastException on a mismatch.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

using SolreTra.Garvevex;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;


namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    // A "data" could be described adequately as a "property value." The general idea of this API is to have a
    // small number of CLR types that represent the common XML schema "types." The Garvevex 2002 API includes these
    // types: data objref list struct listof array enum uniqueProp bits time date BACoid attrref dynamic. 
    // The first five of these are found in the 2002.0 namespace and the remainder are found in the 2002.3 namespace.
    [Serializable]
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class data : ICoreXmlValue
    {
        /// <summary>
        /// May be null. Encode writes it only when it is set, and the qualifier getters below
        /// return defaults or null when it is absent.
        /// </summary>
        public uniqueProp uniqueProp; // This is a MI500 construct that describes indexed properties and qualifiers on attributes.
        // The use of the [XmlElementAttribute] and the DataType in its parameters facilitate the restitution of the CLR type from the XML data.
        [XmlElement("numeric", typeof(object), IsNullable = true)]
        [XmlElement("boolean", typeof(Boolean))]
        [XmlElement("hexBinary", typeof(byte[]), DataType = "hexBinary", IsNullable = true)]
        [XmlElement("unsignedLong", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlElement("unsignedByte", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlElement("long", typeof(int))]
        [XmlElement("short", typeof(short))]
        [XmlElement("float", typeof(float))]
        [XmlElement("double", typeof(double))]
        [XmlElement("enum", typeof(XmlEnum), IsNullable = true)]
        [XmlElement("string", typeof(string), IsNullable = true)]
        [XmlElement("date", typeof(string), IsNullable = true)]
        [XmlElement("time", typeof(string), IsNullable = true)]
        [XmlElement("BACoid", typeof(BACoid), IsNullable = true)]
        [XmlElement("attrref", typeof(attrref), IsNullable = true)]
        [XmlElement("objref", typeof(objref), IsNullable = true)]
        [XmlElement("bits", typeof(bits), IsNullable = true)]
        [XmlElement("none", typeof(object))]
        [XmlElement("list", typeof(list))]
        [XmlElement("listof", typeof(listof))]
        [XmlElement("struct", typeof(@struct))]
        [XmlElement("array", typeof(array))]
        [XmlElement("unsignedShort", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlElement("oid", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlChoiceIdentifier("ValueElementName")]
        public object Value;

        /// <summary>
        /// XmlSerializer uses this as the choice identifier for Value. Each ParmDataType member
        /// name must match one of the XmlElement names above, and Value's CLR type must match the
        /// type listed for that name. The DataValidator constructor reads the same attribute list
        /// by reflection to build its type map and its nullable set.
        /// </summary>
        [XmlIgnore]
        public ParmDataType ValueElementName;

        /// <summary>
        /// Serialized as an xs:integer attribute but held as a string. Save and Restore carry it
        /// after the value, and ReadXml copies it from the propId attribute, giving null when the
        /// attribute is absent.
        /// </summary>
        [XmlAttribute(DataType = "integer")]
        public string propId;

        /// <summary>
        /// Context tag numbers that Encode wraps around the uniqueProp block and the value block.
        /// Decode peeks at the next tag number to tell the two blocks apart.
        /// </summary>
        private const byte uniquePropertyTag = 0;
        private const byte elementValueTag = 1;

        public data()
        {
        }

        /// <summary>
        /// Delegates with no uniqueProp attached.
        /// </summary>
        public data(Object value, ParmDataType parmDataType) : this(value, parmDataType, null) { }

        /// <summary>
        /// Stores the arguments as given, without checking that value's type fits parmDataType.
        /// DataValidator.IsValidType is the separate check for that.
        /// </summary>
        public data(Object value, ParmDataType parmDataType, uniqueProp uniqueProp)
        {
            this.Value = value;
            this.ValueElementName = parmDataType;
            this.uniqueProp = uniqueProp;
        }

        // Write the property (value, propId as well as other meta-data)
        public void Save(BinaryWriter writer)
        {
            // The order is uniqueProp, one kind byte, the value, then propId. Restore reads in
            // exactly this order, so any change must be made in both methods.
            uniqueProp.Save(this.uniqueProp, writer);
            // The kind is written as its enum number cast to byte, so ParmDataType members must
            // fit in 0..255 and keep their numbers for saved data to restore correctly.
            writer.Write((byte)this.ValueElementName);
            switch (this.ValueElementName)
            {
                case ParmDataType.boolean:
                    writer.Write((Boolean)this.Value); break;
                case ParmDataType.unsignedByte:
                    // Unsigned kinds are written as text through Convert.ToString. This accepts
                    // both a string, as FromUInt32 builds, and a number, as Decode builds. A null
                    // value is passed on as null.
                    CoreXmlDataTypeUtility.SaveString(this.Value == null ? null : Convert.ToString(this.Value), writer); break;
                case ParmDataType.@short:
                    writer.Write((Int16)this.Value); break;
                case ParmDataType.unsignedShort:
                    CoreXmlDataTypeUtility.SaveString(this.Value == null ? null : Convert.ToString(this.Value), writer); break;
                case ParmDataType.@long:
                    writer.Write((Int32)this.Value); break;
                case ParmDataType.unsignedLong:
                    CoreXmlDataTypeUtility.SaveString(this.Value == null ? null : Convert.ToString(this.Value), writer); break;
                case ParmDataType.@float:
                    writer.Write((Single)this.Value); break;
                case ParmDataType.@double:
                    writer.Write((Double)this.Value); break;
                // XmlEnum writes its own fields. Restore creates an empty XmlEnum and has it read
                // them back.
                case ParmDataType.@enum:
                    ((XmlEnum)this.Value).Save(writer); break;
                case ParmDataType.@string:
                    CoreXmlDataTypeUtility.SaveString((String)this.Value, writer); break;
                case ParmDataType.time:
                    CoreXmlDataTypeUtility.SaveString((String)this.Value, writer); break;
                case ParmDataType.date:
                    CoreXmlDataTypeUtility.SaveString((String)this.Value, writer); break;
            }
            // Kinds not listed above, such as list, struct, array or bits, write nothing between
            // the kind byte and propId. Restore likewise reads nothing for them.
            CoreXmlDataTypeUtility.SaveString(this.propId, writer);
        }

        // Read the property (value, propId as well as other meta-data)
        public void Restore(BinaryReader reader)
        {
            // Mirrors Save step for step. A kind byte that matches no case reads nothing more
            // before propId and leaves Value as it was.
            this.uniqueProp = uniqueProp.Restore(reader);
            this.ValueElementName = (ParmDataType)reader.ReadByte();
            switch (this.ValueElementName)
            {
                case ParmDataType.boolean:
                    this.Value = reader.ReadBoolean(); break;
                case ParmDataType.unsignedByte:
                    // The unsigned kinds come back as strings whatever type was saved. For
                    // example, a byte 5 decoded under unsignedByte is saved as "5" and restored as
                    // "5". ToUInt32 and ConvertTo handle this through Convert.
                    this.Value = CoreXmlDataTypeUtility.RestoreString(reader); break;
                case ParmDataType.@short:
                    this.Value = reader.ReadInt16(); break;
                case ParmDataType.unsignedShort:
                    this.Value = CoreXmlDataTypeUtility.RestoreString(reader); break;
                case ParmDataType.@long:
                    this.Value = reader.ReadInt32(); break;
                case ParmDataType.unsignedLong:
                    this.Value = CoreXmlDataTypeUtility.RestoreString(reader); break;
                case ParmDataType.@float:
                    this.Value = reader.ReadSingle(); break;
                case ParmDataType.@double:
                    this.Value = reader.ReadDouble(); break;
                case ParmDataType.@enum:
                    this.Value = new XmlEnum();
                    ((XmlEnum)this.Value).Restore(reader); 
                    break;
                case ParmDataType.@string:
                    this.Value = CoreXmlDataTypeUtility.RestoreString(reader); break;
                case ParmDataType.time:
                    this.Value = CoreXmlDataTypeUtility.RestoreString(reader); break;
                case ParmDataType.date:
                    this.Value = CoreXmlDataTypeUtility.RestoreString(reader); break;
            }
            this.propId = CoreXmlDataTypeUtility.RestoreString(reader);
        }

        #region Construction
        /// <summary>
        /// Stores the decimal text, so 42u becomes "42", which matches the string type declared for
        /// unsignedLong in the XML attributes.
        /// </summary>
        public static data FromUInt32(uint value) { return new data(value.ToString(), ParmDataType.unsignedLong); }

        /// <summary>
        /// Uses a fixed set of 0xffffffff; the two-argument overload lets the caller choose the
        /// set.
        /// </summary>
        public static data FromEnum(ushort value) { return new data(new XmlEnum(0xffffffff, value), ParmDataType.@enum); }

        public static data FromEnum(uint set, ushort value) { return new data(new XmlEnum(set, value), ParmDataType.@enum); }

        public static data FromSingle(Single value) { return new data(value, ParmDataType.@float); }
         
        public static data FromBoolean(bool value) { return new data(value, ParmDataType.boolean); }

        public static data FromListOf(listof value) { return new data(value, ParmDataType.listof); }

        public static data FromList(list value) { return new data(value, ParmDataType.list); }

        /// <summary>
        /// Wraps the collection in a listof tagged with elementDataType. A listof value reports
        /// false from IsBacnetEncodeable, and Save writes no body for it.
        /// </summary>
        public static data FromListOf(ICollection<object> values, ParmDataType elementDataType)
        {
            return FromListOf(new listof(values, elementDataType));
        }

        #endregion

        #region XmlSerializer support
        /// <summary>
        /// Hand-written reader for the data element. It reads propId, then up to two child
        /// elements, then the end tag. It fills Value only for enum, array and the kinds
        /// IsBasicServicesType accepts. Any other value element is skipped, which leaves Value
        /// unset while ValueElementName still records the kind.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            reader.MoveToContent();
            this.propId = reader.GetAttribute("propId");
            // Throws if the current element is not named data.
            reader.ReadStartElement("data");

            bool foundValue = false;

            // There are up to two children.  There will always be one non-uniqueProp.
            for (int i = 0; i < 2; ++i)
            {
                // A uniqueProp child may come before or after the value element; either way it
                // replaces the field.
                if (reader.IsStartElement("uniqueProp"))
                {
                    this.uniqueProp = new uniqueProp();
                    this.uniqueProp.ReadXml(reader);
                }

                else if (reader.IsStartElement())
                {
                    // Only the first non-uniqueProp element is taken as the value.
                    if (!foundValue)
                    {
                        foundValue = true;
                        // The element's local name picks the kind; for example, <long> maps
                        // through ParmDataTypeHelper.Parse to ParmDataType.long.
                        this.ValueElementName = ParmDataTypeHelper.Parse(reader.LocalName);
                        if (this.ValueElementName == ParmDataType.@enum)
                        {
                            XmlEnum enumVal = new XmlEnum();
                            enumVal.ReadXml(reader);
                            this.Value = enumVal;
                        }

                        else if (this.ValueElementName == ParmDataType.array)
                        {
                            array arrayVal = new array();
                            arrayVal.ReadXml(reader);
                            this.Value = arrayVal;
                        }

                        else if (ParmDataTypeHelper.IsBasicServicesType(this.ValueElementName))
                        {
                            // IsEmptyElement is read before ReadStartElement moves past the start
                            // tag. An empty element such as <string/> has no end tag, so it yields
                            // null and ReadEndElement is not called. A non-empty element yields
                            // its text as a string whatever the kind, so <long>5</long> gives "5".
                            bool isEmptyElt = reader.IsEmptyElement;
                            reader.ReadStartElement();
                            if (isEmptyElt) { this.Value = null; }
                            else
                            {
                                String s = reader.ReadString();
                                reader.ReadEndElement();
                                this.Value = s;
                            }
                        }

                        else
                        {
                            // Skip consumes the whole element with its children, so the next loop
                            // pass starts at the following sibling.
                            reader.Skip();
                        }

                    }
                }
            }

            // Consumes the closing data tag, so the reader must be at that end tag after at most
            // two children.
            reader.ReadEndElement();
        }
        #endregion

        #region BACnet encoding of data
        /// <summary>
        /// Writes an optional uniqueProp block under context tag 0, then an optional value block
        /// under tag 1. Inside the value block, the inner context tag is the ParmDataType number,
        /// which lets Decode recover the kind.
        /// </summary>
        public void Encode(BACnetWriter wrtr)
        {
            if (this.uniqueProp != null)
            {
                wrtr.WriteOpenCS(uniquePropertyTag);
                this.uniqueProp.Encode(wrtr);
                wrtr.WriteCloseCS(uniquePropertyTag);
            }

            // Don't write a value if the Value is null or the declared ParmDataType is none.
            // This is allowed.
            if (this.Value != null && (this.ValueElementName != ParmDataType.none))
            {
                wrtr.WriteOpenCS(elementValueTag);
                switch (this.ValueElementName)
                {
                    // Each primitive uses its own ParmDataType number as its context tag; for
                    // example, a float is written under tag (byte)ParmDataType.float.
                    case ParmDataType.boolean: wrtr.WriteBooleanCS((bool)this.Value, (byte)ParmDataType.boolean); break;
                    // Convert.ToUInt32 accepts both the string form that FromUInt32 and ReadXml
                    // produce and the numeric forms that Decode produces.
                    case ParmDataType.unsignedLong: wrtr.WriteUnsignedCS(Convert.ToUInt32(Value), (byte)ParmDataType.unsignedLong); break;
                    case ParmDataType.unsignedByte: wrtr.WriteUnsignedCS(Convert.ToUInt32(Value), (byte)ParmDataType.unsignedByte); break;
                    case ParmDataType.unsignedShort: wrtr.WriteUnsignedCS(Convert.ToUInt32(Value), (byte)ParmDataType.unsignedShort); break;
                    case ParmDataType.@long: wrtr.WriteSignedCS(Convert.ToInt32(Value), (byte)ParmDataType.@long); break;
                    case ParmDataType.@short: wrtr.WriteSignedCS(Convert.ToInt32(Value), (byte)ParmDataType.@short); break;
                    case ParmDataType.@float: wrtr.WriteRealCS((float)this.Value, (byte)ParmDataType.@float); break;
                    case ParmDataType.@double: wrtr.WriteDoubleCS((double)this.Value, (byte)ParmDataType.@double); break;
                    case ParmDataType.@string: wrtr.WriteStringCS((string)this.Value, (byte)ParmDataType.@string); break;
                    case ParmDataType.date: wrtr.WriteStringCS((String)this.Value, (byte)ParmDataType.date); break;
                    case ParmDataType.time: wrtr.WriteStringCS((String)this.Value, (byte)ParmDataType.time); break;
                    // Enums get their own opening and closing tag around XmlEnum's encoding, and
                    // the enum case in Decode matches this layout.
                    case ParmDataType.@enum:
                        XmlEnum xenum = (XmlEnum)Value;
                        wrtr.WriteOpenCS((byte)ParmDataType.@enum);
                        xenum.Encode(wrtr);
                        wrtr.WriteCloseCS((byte)ParmDataType.@enum);
                        break;
                    // Kinds without a case here, such as struct, list, listof, array, bits or
                    // hexBinary, throw.
                    default:
                        throw new InvalidOperationException("Bad ValueElementName");
                }

                wrtr.WriteCloseCS(elementValueTag);
            }
        }

        /// <summary>
        /// Peeks at each tag before reading it, so both blocks are optional. With no uniqueProp
        /// block the qualifier stays null. With no value block the result is kind none with a null
        /// Value.
        /// </summary>
        public static data Decode(BACnetReader rdr)
        {
            uniqueProp uniqueProp = null;
            byte tagNumber = rdr.PeekAtTagNumberCS();
            if (tagNumber == uniquePropertyTag)
            {
                rdr.ReadOpenTag(uniquePropertyTag);
                uniqueProp = uniqueProp.Decode(rdr);
                rdr.ReadCloseTag(uniquePropertyTag);
            }

            data d;
            tagNumber = rdr.PeekAtTagNumber();
            if (tagNumber == elementValueTag)
            {
                rdr.ReadOpenTag(elementValueTag);
                // The inner context tag number is read as the ParmDataType, mirroring Encode.
                tagNumber = rdr.PeekAtTagNumberCS();
                switch ((ParmDataType)tagNumber)
                {
                    case ParmDataType.boolean: d = new data(rdr.ReadBooleanCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.unsignedLong: d = new data(rdr.ReadUnsignedCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.@long: d = new data(rdr.ReadSignedCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.@float: d = new data(rdr.ReadRealCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.@double: d = new data(rdr.ReadDoubleCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.@string:
                    case ParmDataType.date:
                    case ParmDataType.time:
                        d = new data(rdr.ReadStringCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.@enum:
                        rdr.ReadOpenTag(tagNumber);
                        XmlEnum e = XmlEnum.Decode(rdr);
                        rdr.ReadCloseTag(tagNumber);
                        d = new data(e, ParmDataType.@enum, uniqueProp);
                        break;
                    // Numbers keep whatever type the reader returns, except for the byte, short
                    // and ushort kinds, which are narrowed by a cast; an unsignedByte of 200 is
                    // stored as byte 200.
                    case ParmDataType.unsignedByte: d = new data((byte)rdr.ReadUnsignedCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.@short: d = new data((Int16)rdr.ReadSignedCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    case ParmDataType.unsignedShort: d = new data((ushort)rdr.ReadUnsignedCS(tagNumber), (ParmDataType)tagNumber, uniqueProp); break;
                    // An inner tag that is not one of the primitive kinds above stops decoding
                    // with an ArgumentException.
                    default: throw new ArgumentException("Invalid element value in BACnet data payload");
                }

                rdr.ReadCloseTag(elementValueTag);
            }

            // Although it is mandatory for the uniqueProp to be encoded along with the element value it is possible
            // to not write an element value.  In this case, use the ParmDataType.none value to indicate the lack of a
            // value.
            else
            {
                d = new data(null, ParmDataType.none, uniqueProp);
            }

            return d;
        }
        #endregion

        #region Utility Methods & Helpers
        /// <summary>
        /// Property that simply yields the Value, typed as object.
        /// </summary>
        [XmlIgnore]
        public object DataValue { get { return Value; } }

        [XmlIgnore]
        public ParmDataType DataType { get { return this.ValueElementName; } }

        /// <summary>
        /// True for the three unsigned kinds, whose Value may be either a string or a number.
        /// ToUInt32 and ConvertTo use this to route the value through Convert.
        /// </summary>
        [XmlIgnore]
        public bool IsUnsigned
        {
            get
            {
                switch (this.ValueElementName)
                {
                    case ParmDataType.unsignedLong: case ParmDataType.unsignedByte: case ParmDataType.unsignedShort: return true;
                    default: return false;
                }
            }
        }

        [XmlIgnore]
        public bool IsEnumerated { get { return (this.ValueElementName == ParmDataType.@enum); } }

        [XmlIgnore]
        public bool IsBoolean { get { return (this.ValueElementName == ParmDataType.boolean); } }

        [XmlIgnore]
        public bool IsSingle { get { return (this.ValueElementName == ParmDataType.@float); } }

        [XmlIgnore]
        public bool IsListOf { get { return (this.ValueElementName == ParmDataType.listof); } }

        /// <summary>
        /// Looks only at ValueElementName, not at Value. It returns false for the four container
        /// kinds and true for every other kind.
        /// </summary>
        [XmlIgnore]
        public bool IsBacnetEncodeable
        {
            get
            {
                if ((this.ValueElementName == ParmDataType.@struct)
                    || (this.ValueElementName == ParmDataType.list)
                    || (this.ValueElementName == ParmDataType.listof)
                    || (this.ValueElementName == ParmDataType.array))
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Converts through Convert, so "42" and a byte 42 both give 42u. Text outside the uint
        /// range throws from Convert. Any kind that is not unsigned throws InvalidCastException,
        /// even when Value holds a number.
        /// </summary>
        public uint ToUInt32()
        {
            if (this.IsUnsigned) { return Convert.ToUInt32(Value); }
            throw new InvalidCastException();
        }

        /// <summary>
        /// Returns the number held by the XmlEnum, and throws InvalidCastException when the kind is
        /// not enum.
        /// </summary>
        public ushort ToEnum()
        {
            return ToXmlEnum().Value;
        }

        public XmlEnum ToXmlEnum()
        {
            if (this.IsEnumerated) { return (XmlEnum)this.Value; }
            throw new InvalidCastException();
        }

        /// <summary>
        /// Throws NullReferenceException when Value is null, as happens for kind none after Decode
        /// or for an empty XML value element.
        /// </summary>
        public override String ToString()
        {
            return this.Value.ToString();
        }

        public bool ToBoolean()
        {
            if (this.IsBoolean) { return (bool)Value; }
            throw new InvalidCastException();
        }

        public float ToSingle()
        {
            if (this.IsSingle) { return (float)Value; }
            throw new InvalidCastException();
        }

        /// <summary>
        /// Takes the category from uniqueProp, falling back to AttributeCategory.Default when no
        /// uniqueProp is attached.
        /// </summary>
        [XmlIgnore]
        public AttributeCategory AttributeCategory // The extended portion of the attribute (i.e. writable, explicit/implict/peek...)
        {
            get
            {
                if (this.uniqueProp != null) { return uniqueProp.AttributeCategory; }
                return AttributeCategory.Default;
            }
        }

        /// <summary>
        /// Each qualifier getter returns uniqueProp.Item only when Item has the named type, else
        /// null. Because Item is a single object, at most one of these five getters is non-null for
        /// a given data.
        /// </summary>
        [XmlIgnore]
        public uniquePropNumericProp NumericProp
        {
            get
            {
                if (this.uniqueProp != null) { return this.uniqueProp.Item as uniquePropNumericProp; }
                return null;
            }
        }

        [XmlIgnore]
        public uniquePropStringProp StringProp
        {
            get
            {
                if (this.uniqueProp != null) { return this.uniqueProp.Item as uniquePropStringProp; }
                return null;
            }
        }

        [XmlIgnore]
        public uniquePropEnumProp EnumProp
        {
            get
            {
                if (this.uniqueProp != null) { return this.uniqueProp.Item as uniquePropEnumProp; }
                return null;
            }
        }

        [XmlIgnore]
        public uniquePropDateProp DateProp
        {
            get
            {
                if (this.uniqueProp != null) { return this.uniqueProp.Item as uniquePropDateProp; }
                return null;
            }
        }

        [XmlIgnore]
        public uniquePropTimeProp TimeProp
        {
            get
            {
                if (this.uniqueProp != null) { return this.uniqueProp.Item as uniquePropTimeProp; }
                return null;
            }
        }

        /// <summary>
        /// Unsigned kinds are first turned into a uint, so T must be uint for them:
        /// ConvertTo&lt;uint&gt;() on "42" gives 42, while ConvertTo&lt;int&gt;() throws
        /// InvalidCastException from the unbox. Other kinds are cast directly, so T must be the
        /// exact stored value type or a reference type the stored object can be cast to.
        /// </summary>
        public T ConvertTo<T>()
        {
            T result;
            if (this.IsUnsigned)
            {
                result = (T)(object)ToUInt32();
            }
            else
            {
                result = (T)this.DataValue;
            }

            return result;
        }
        #endregion
    }
}
