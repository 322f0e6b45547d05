/*
 * Converts BACnet-encoded property values that need hand-written handling into a generic XML tree
 * of array, listof, struct and structElement elements, with typed leaves such as float,
 * unsignedShort, BACoid, enum, date and hexBinary. Each method takes a BACnetReader and an
 * XmlWriter that the caller shares across calls. Where a method returns true, it has read from the
 * opening tag numbered `tag` through its closing tag and written one balanced subtree. When an
 * optional field is missing from the encoding, a fixed filler value is written so the XML keeps
 * the same shape. Several methods take enum set names or sub-field types from a UniqueProperty
 * description. Some decoders call others: event parameters use the input-reference decoder,
 * destination and recipient lists share the recipient decoder, and the list-of-references decoder
 * calls the single-reference decoder once per entry.
 */
using SolreTra.Garvevex.BACnet;
using System;
using System.Globalization;
using System.Xml;

namespace SolreTra.GarvevexIII.MoiConversions
{
    /// <summary>
    /// Every member is static and the class has no fields, so all state lives in the reader
    /// position and the open-element stack of the writer passed to each call.
    /// </summary>
    internal static class BACNetDecoderSpecialCase
    {
        #region External Interface

        /// <summary>
        /// Decodes a sequence of pairs into an array of two-member structs: a REAL under context
        /// tag 0 becomes a float, and an unsigned under context tag 1 becomes an unsignedShort. The
        /// method returns false once the opening tag has been read if the next item is another
        /// opening tag or is application-tagged, so this method handles only the flat
        /// context-tagged pair form.
        /// </summary>
        internal static bool BACGetIEIEJConsumedWH(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex)
        {
            // BV# 876925-210335-1
            // integralElementInterval Element Type changed from float
            // to BACnetARRAY OF BACnetIntegralSpan. workaroud added to convert data to Xml.

            reader.ReadOpenTag(tag);
            // These are peeks, so when the method returns false nothing after the opening tag has
            // been consumed and no XML has been written.
            if (reader.PeekForOpen() || reader.PeekForAP())
            {
                return false;
            }

            output.WriteStartElement("array");
            // Each pass must read exactly one REAL and then one unsigned, in that order, because
            // each read names its tag. An encoding with no pairs still produces an empty array
            // element.
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");
                output.WriteStartElement("structElement");
                // The REAL goes through AsNormalizedXmlFloat before ToString, so the text is
                // whatever that extension produces, not the default float formatting.
                output.WriteElementString("float", reader.ReadRealCS(0).AsNormalizedXmlFloat().ToString());
                output.WriteEndElement(); //structElement
                output.WriteStartElement("structElement");
                output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(1).ToString());
                output.WriteEndElement(); // structElement
                output.WriteEndElement(); // struct
            }

            // The closing tag is read before the array is closed. The two orders are independent,
            // but both the reader and the writer must end balanced for the caller's next step.
            reader.ReadCloseTag(tag);
            output.WriteEndElement(); // array

            return true;
        }

        /// <summary>
        /// Decodes a two-way choice: context tag 0 becomes a float element and context tag 1
        /// becomes a long element. Any other tag number writes nothing, the closing tag is still
        /// expected next, and the method returns true on every path.
        /// </summary>
        internal static bool BACGetScale(
            BACnetReader reader,
            XmlWriter output,
            byte tag)
        {
            // BV# 876925-210335-2

            reader.ReadOpenTag(tag);
            // The tag number is only peeked, so the ReadRealCS or ReadSignedCS in the chosen case
            // consumes the item itself.
            int tagType = reader.PeekAtTagNumber();
            switch (tagType)
            {
                case 0:
                    output.WriteElementString("float", reader.ReadRealCS(0).AsNormalizedXmlFloat().ToString());
                    break;
                case 1:
                    output.WriteElementString("long", reader.ReadSignedCS(1).ToString());
                    break;
            }

            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Reads two required unsigned values, under context tags 0 and then 1, into one struct of
        /// two unsignedLong members. Neither value is peeked for absence, so both must be present.
        /// </summary>
        internal static bool BACGetPreScale(
            BACnetReader reader,
            XmlWriter output,
            byte tag)
        {
            // BV# 876925-210335-3

            reader.ReadOpenTag(tag);
            output.WriteStartElement("struct");

            output.WriteStartElement("structElement");
            output.WriteElementString("unsignedLong", reader.ReadUnsignedCS(0).ToString());
            output.WriteEndElement(); //structElement
            output.WriteStartElement("structElement");
            output.WriteElementString("unsignedLong", reader.ReadUnsignedCS(1).ToString());
            output.WriteEndElement(); //structElement

            output.WriteEndElement(); // struct
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Writes a four-member struct: a nested date-and-time struct from the group under context
        /// tag 0, unsigned values under tags 1 and 2, and an enum under tag 3. The fields must
        /// appear in that order, because each read names its expected tag.
        /// </summary>
        internal static bool BACGetAccumulatorRecord(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            UniqueProperty prop)
        {
            // BV# 876925-210335-4

            reader.ReadOpenTag(tag);
            output.WriteStartElement("struct");

            // Context tag 0 wraps an application-tagged date followed by an application-tagged
            // time, which is why AP reads sit between this open and the matching close below.
            reader.ReadOpenTag(0);
            output.WriteStartElement("structElement");
            output.WriteStartElement("struct");
            output.WriteStartElement("structElement");
            // The date is written with the format string "yyyy" passed to its own ToString. The
            // time uses the parameterless ToString.
            output.WriteElementString("date", reader.ReadDateAP().ToString("yyyy"));
            output.WriteEndElement(); //structElement
            output.WriteStartElement("structElement");
            output.WriteElementString("time", reader.ReadTimeAP().ToString());
            output.WriteEndElement(); //structElement
            output.WriteEndElement(); //struct

            output.WriteEndElement(); //structElement
            reader.ReadCloseTag(0);

            output.WriteStartElement("structElement");
            output.WriteElementString("unsignedLong", reader.ReadUnsignedCS(1).ToString());
            output.WriteEndElement(); //structElement
            output.WriteStartElement("structElement");
            output.WriteElementString("unsignedLong", reader.ReadUnsignedCS(2).ToString());
            output.WriteEndElement(); //structElement
            output.WriteStartElement("structElement");
            output.WriteStartElement("enum");
            // The enum set name comes from the fourth sub-property of prop, so prop must describe
            // all four fields of the record.
            output.WriteAttributeString("set", prop.Properties[3].Data);
            output.WriteString(reader.ReadEnum16CS(3).ToString());
            output.WriteEndElement(); // enum

            output.WriteEndElement(); //structElement
            // The fourth structElement and the struct opened before it are both closed here.
            output.WriteEndElement(); // struct
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes a two-level nesting. The outer listof holds one inner listof per context-tag-0
        /// group, and each inner listof holds structs of exactly thirteen structElements. Each
        /// optional field under tags 0, 3, 5 and 6 expands into a boolean presence flag plus a
        /// value, with a zero or fixed filler when absent, so every struct has the same length.
        /// </summary>
        internal static bool BACGetAction(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty uniqueProp)
        {
            // BV# 876924-1464128-1
            // Action is a two dimensional array. When no unit is specified, just use the first dimension.

            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                // An element index of 0 is refused before anything is read, leaving the reader and
                // the writer untouched.
                return false;
            }

            // This peek happens before ReadOpenTag, so an application-tagged value where the
            // opening tag should be returns false with nothing consumed.
            if (reader.PeekForAP())
            {
                return false;
            }

            reader.ReadOpenTag(tag);
            // The outer listof has one entry per tag-0 group. An empty encoding still yields an
            // empty listof.
            output.WriteStartElement("listof");

            while (!reader.PeekForCloseCS(tag))
            {
                reader.ReadOpenTag(0);
                output.WriteStartElement("listof");

                while (!reader.PeekForCloseCS(0))
                {
                    output.WriteStartElement("struct");
                    // When optional context tag 0 is present, it becomes flag "1" plus its object
                    // identifier. When it is absent, flag "0" and a BACoid with id 8 and instance
                    // 0 take its two slots.
                    if (reader.PeekAtTagNumber() == 0)
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "1");
                        output.WriteEndElement();
                        ObjectIdentifier oidDevice = reader.ReadObjectIdentifierCS(0);
                        output.WriteStartElement("structElement");
                        output.WriteStartElement("BACoid");
                        output.WriteAttributeString("id", oidDevice.ObjectType.ToString());
                        output.WriteString(oidDevice.InstanceNumber.ToString());

                        output.WriteEndElement(); // BACoid
                        output.WriteEndElement(); // structElement
                    }
                    else
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "0");
                        output.WriteEndElement();
                        output.WriteStartElement("structElement");
                        output.WriteStartElement("BACoid");
                        output.WriteAttributeString("id", "8");
                        output.WriteString("0");
                        output.WriteEndElement(); // BACoid
                        output.WriteEndElement(); // structElement
                    }

                    // Context tag 1 is read unconditionally, so every command must carry it.
                    ObjectIdentifier oidObject = reader.ReadObjectIdentifierCS(1);
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("BACoid");
                    output.WriteAttributeString("id", oidObject.ObjectType.ToString());
                    output.WriteString(oidObject.InstanceNumber.ToString());
                    output.WriteEndElement(); // BACoid
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    output.WriteStartElement("enum");
                    // The set name is taken from the fourth child of the first grandchild of
                    // uniqueProp, so uniqueProp must carry the full nested layout of the command
                    // struct.
                    output.WriteAttributeString(
                        "set",
                        uniqueProp.Properties[0].Properties[0].Properties[3].Data);
                    output.WriteString(reader.ReadEnum16CS(2).ToString());
                    output.WriteEndElement(); //enum

                    output.WriteEndElement(); // structElement
                    // Tag 3 follows the same flag-and-value pattern. Because this is only a peek,
                    // an absent tag 3 leaves the next item for the tag-4 decode below.
                    if (reader.PeekAtTagNumber() == 3)
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "1");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(3).ToString());
                        output.WriteEndElement();
                        // for unsignedShort do not collapse the output.WriterWriteElementString(). The Test Framework looks for
                        // empty elements as a short notation for none. Since this is allowable content in the set,
                        // distinguish between not present and there, but empty.
                    }
                    else
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "0");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedShort", "0");
                        output.WriteEndElement();
                    }

                    output.WriteStartElement("structElement");
                    // The value under context tag 4 is decoded through MoitoXml.DecodeProperty,
                    // using the seventh child of the same nested description and its Type. Its
                    // concrete XML form therefore comes from that description, not from this
                    // method.
                    var propDecode = uniqueProp.Properties[0].Properties[0].Properties[6];
                    MoitoXml.DecodeProperty(reader, propDecode, propDecode.Type, output, 4);
                    output.WriteEndElement(); // structElement

                    // Optional tag 5 uses the same pattern; when absent, it writes flag "0" and
                    // value "0" as unsignedByte.
                    if (reader.PeekAtTagNumber() == 5)
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "1");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedByte", reader.ReadUnsignedCS(5).ToString());
                        output.WriteEndElement();

                        // for unsignedByte do not collapse the output.WriterWriteElementString(). The Test Framework looks for
                        // empty elements as a short notation for none. Since this is allowable content in the set,
                        // distinguish between not present and there, but empty.
                    }
                    else
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "0");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedByte", "0");
                        output.WriteEndElement();
                    }

                    // Optional tag 6 uses the same pattern, written as unsignedLong.
                    if (reader.PeekAtTagNumber() == 6)
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "1");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedLong", reader.ReadUnsignedCS(6).ToString());
                        output.WriteEndElement();

                        // for unsignedLong do not collapse the output.WriterWriteElementString(). The Test Framework looks for
                        // empty elements as a short notation for invalid. Since this is allowable content in the set,
                        // distinguish between not present and there, but empty.
                    }
                    else
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("boolean", "0");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedLong", "0");
                        output.WriteEndElement();
                    }

                    output.WriteStartElement("structElement");
                    // Tags 7 and 8 are required booleans, written as "1" or "0" and not with
                    // bool.ToString.
                    output.WriteElementString("boolean", reader.ReadBooleanCS(7) ? "1" : "0");
                    output.WriteEndElement();

                    output.WriteStartElement("structElement");
                    output.WriteElementString("boolean", reader.ReadBooleanCS(8) ? "1" : "0");
                    output.WriteEndElement();

                    output.WriteEndElement(); // struct
                }

                // The inner listof is closed, and then the tag-0 group's closing tag is read.
                // After that, the outer loop peeks again for either another group or the closing
                // tag `tag`.
                output.WriteEndElement(); // listof
                reader.ReadCloseTag(0);
            }

            output.WriteEndElement(); // listof
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Turns a three-way choice into a struct whose first member is the choice number and whose
        /// second member is the value. For example, an item under tag 1 holding 40 becomes
        /// unsignedByte 1 followed by unsignedShort 40. Tag 2 gives a float, and any other tag
        /// writes nothing before the closing tag is read.
        /// </summary>
        internal static bool BACGetShedLevel(
            BACnetReader reader,
            XmlWriter output,
            byte tag)
        {
            // BV# 876925-1482110-1
           //        shed-level
           //[0] unsigned
           //[1] unsigned
           //[2] REAL

            reader.ReadOpenTag(tag);
            var tagType = reader.PeekAtTagNumber();
            switch (tagType)
            {
                case 0:
                    output.WriteStartElement("struct");

                    output.WriteStartElement("structElement");
                    // The discriminator is a literal that matches the case, not data from the
                    // reader. Only the second member consumes an item.
                    output.WriteElementString("unsignedByte", "0");
                    output.WriteEndElement(); //structElement
                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(0).ToString());
                    output.WriteEndElement(); //structElement

                    output.WriteEndElement(); //struct
                    break;
                case 1:
                    output.WriteStartElement("struct");

                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedByte", "1");
                    output.WriteEndElement(); //structElement
                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(1).ToString());
                    output.WriteEndElement(); //structElement

                    output.WriteEndElement(); //struct
                    break;
                case 2:
                    output.WriteStartElement("struct");

                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedByte", "2");
                    output.WriteEndElement(); //structElement
                    output.WriteStartElement("structElement");
                    output.WriteElementString("float", reader.ReadRealCS(2).AsNormalizedXmlFloat().ToString());
                    output.WriteEndElement(); //structElement

                    output.WriteEndElement(); //struct
                    break;
                default:
                    break;
            }

            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes a list of references into two-member structs: an optional object identifier
        /// under tag 0, and a required object identifier under tag 1. With useElementIndex set, the
        /// loop stops after one entry and the closing tag is read next, so the encoding is then
        /// expected to hold just that entry.
        /// </summary>
        internal static bool BACGetMemberList(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex)
        {
            // BV# 876924-1464148-2
            // The schema indicates a listOf element, however, we will only ever be reading or writing
            // a single element.

            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("listof");
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");

                ObjectIdentifier oidData;
                // The presence of tag 0 decides whether ReadObjectIdentifierCS(0) consumes an
                // item. The else branch consumes nothing.
                if (reader.PeekAtTagNumberCS() == 0)
                {
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("BACoid");
                    oidData = reader.ReadObjectIdentifierCS(0);
                    output.WriteAttributeString("id", oidData.ObjectType.ToString());
                    output.WriteString(oidData.InstanceNumber.ToString());
                    output.WriteEndElement(); // BACoid
                    output.WriteEndElement(); // structElement
                }
                else
                {
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("BACoid");
                    // When tag 0 is absent, a BACoid with id 1023 and instance 0 fills the first
                    // member, so every struct keeps two members.
                    output.WriteAttributeString("id", "1023");
                    output.WriteString("0");
                    output.WriteEndElement(); // BACoid
                    output.WriteEndElement(); // structElement
                }

                oidData = reader.ReadObjectIdentifierCS(1);
                output.WriteStartElement("structElement");
                output.WriteStartElement("BACoid");
                output.WriteAttributeString("id", oidData.ObjectType.ToString());
                output.WriteString(oidData.InstanceNumber.ToString());
                output.WriteEndElement(); // BACoid

                output.WriteEndElement(); // structElement
                output.WriteEndElement(); // struct

                if (useElementIndex)
                {
                    // Only outputs one element.
                    break;
                }
            }

            output.WriteEndElement(); // listOf
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes an array whose entries are each a context-tag-0 group holding a list of pairs.
        /// Each pair becomes a two-member struct, and both members are decoded by
        /// MoitoXml.DecodeProperty with the first and second children of the nested description.
        /// The same 0xff tag argument is passed for both, so how each member is read is left to
        /// DecodeProperty.
        /// </summary>
        internal static bool BACGetWeeklySchedule(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty uniqueProp)
        {
            // BV# 876924-1464169-2
            // Get the data from the array and output it in an array
            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("array");

            while (!reader.PeekForCloseCS(tag))
            {
                // Each array entry opens its listof before the tag-0 group is read. The listof is
                // closed before that group's closing tag is consumed.
                output.WriteStartElement("listof");

                reader.ReadOpenTag(0);
                while (!reader.PeekForCloseCS(0))
                {
                    output.WriteStartElement("struct");

                    output.WriteStartElement("structElement");
                    var subProp = uniqueProp.Properties[0].Properties[0].Properties[0];
                    // The two DecodeProperty calls must consume exactly one item each, because the
                    // loop condition peeks for the group's closing tag right after them.
                    MoitoXml.DecodeProperty(reader, subProp, subProp.Type, output, 0xff);
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    subProp = uniqueProp.Properties[0].Properties[0].Properties[1];
                    MoitoXml.DecodeProperty(reader, subProp, subProp.Type, output, 0xff);
                    output.WriteEndElement(); // structElement

                    output.WriteEndElement(); // struct
                }

                output.WriteEndElement(); // listof
                reader.ReadCloseTag(0);

                if (useElementIndex)
                {
                    // Only outputs one element.
                    break;
                }
            }

            output.WriteEndElement(); // array
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes a list of entries into seven-member structs: a kind number, an object
        /// identifier, a date, a pair of dates, a hexBinary, a listof of time/value pairs, and an
        /// unsigned. The choice under tag 0 or tag 1 fills only one of the middle slots. The others
        /// get "*.*.*.*", "000000" or a fixed BACoid, so every entry has the same shape.
        /// </summary>
        internal static bool BACGetExceptionSchedule(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty uniqueProp)
        {
            // This is a CHOICE.
            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("listof");
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");

                output.WriteStartElement("structElement");
                // The unsignedByte element is opened before the choice is known. Each branch below
                // writes the kind number and then closes both this element and its structElement.
                output.WriteStartElement("unsignedByte");

                var bTag = reader.PeekAtTagNumber();
                if (bTag == 0)
                {
                    reader.ReadOpenTag(0);
                    // Inside the tag-0 group, inner tag 0, 1 or 2 maps to kind 2, 3 or 4. For
                    // example, an inner tag 1 writes "3". All three are peeks, so nothing is
                    // consumed yet.
                    if (reader.PeekAtTagNumber() == 0)
                    {
                        output.WriteString("2");
                        output.WriteEndElement(); // unsignedByte
                        output.WriteEndElement(); // structElement
                    }
                    else if (reader.PeekAtTagNumber() == 1)
                    {
                        output.WriteString("3");
                        output.WriteEndElement(); // unsignedByte
                        output.WriteEndElement(); // structElement
                    }
                    else if (reader.PeekAtTagNumber() == 2)
                    {
                        output.WriteString("4");
                        output.WriteEndElement(); // unsignedByte
                        output.WriteEndElement(); // structElement
                    }

                    output.WriteStartElement("structElement");
                    output.WriteStartElement("BACoid");
                    // This branch carries no object identifier, so a BACoid with id 161 and
                    // instance 0 fills the slot.
                    output.WriteAttributeString("id", "161");
                    output.WriteString("0");
                    output.WriteEndElement(); // BACoid
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    output.WriteStartElement("date");
                    // A date is consumed only when the inner tag is 0. Otherwise the wildcard
                    // "*.*.*.*" is written.
                    output.WriteString(
                        (reader.PeekAtTagNumber() == 0) ? reader.ReadDateCS(0).ToString("yyyy") : "*.*.*.*");
                    output.WriteEndElement(); // date
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    if (reader.PeekAtTagNumber() == 1)
                    {
                        // Inner tag 1 is decoded as a Struct through DecodeProperty, using the
                        // fourth child of the first child of uniqueProp and tag argument 1. The
                        // else branch writes two wildcard dates, giving the same two-member shape.
                        MoitoXml.DecodeProperty(reader, uniqueProp.Properties[0].Properties[3], BACNetType.Struct, output, 1);
                    }
                    else
                    {
                        // if none supplied, verify is not there
                        output.WriteStartElement("struct");
                        output.WriteStartElement("structElement");
                        output.WriteElementString("date", "*.*.*.*");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("date", "*.*.*.*");
                        output.WriteEndElement(); // structElement

                        output.WriteEndElement(); // struct
                    }

                    output.WriteEndElement(); // structElement
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("hexBinary");
                    // An octet string is consumed only under inner tag 2. Otherwise "000000" is
                    // written.
                    output.WriteString(
                        (reader.PeekAtTagNumber() == 2) ? reader.ReadOctetStringCS(2).ToString() : "000000");
                    output.WriteEndElement(); // hexBinary

                    output.WriteEndElement(); //structElement

                    // The tag-0 group must close after its single inner item. Because the checks
                    // above only peek, just the matching branch consumed data.
                    reader.ReadCloseTag(0);
                }
                else if (bTag == 1)
                {
                    // Choice tag 1 is an object identifier and becomes kind 1. The date, date pair
                    // and octet string slots get the same fillers as the tag-0 branch.
                    output.WriteString("1");
                    output.WriteEndElement(); // unsignedByte
                    output.WriteEndElement(); // structElement

                    ObjectIdentifier oidData = reader.ReadObjectIdentifierCS(1);
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("BACoid");
                    output.WriteAttributeString("id", oidData.ObjectType.ToString());
                    output.WriteString(oidData.InstanceNumber.ToString());
                    output.WriteEndElement(); // BACoid
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    output.WriteStartElement("date");
                    output.WriteString("*.*.*.*");
                    output.WriteEndElement(); // date
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    output.WriteStartElement("struct");
                    output.WriteStartElement("structElement");
                    output.WriteElementString("date", "*.*.*.*");
                    output.WriteEndElement(); // structElement
                    output.WriteStartElement("structElement");
                    output.WriteElementString("date", "*.*.*.*");
                    output.WriteEndElement(); // structElement

                    output.WriteEndElement(); // struct
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    output.WriteStartElement("hexBinary");
                    output.WriteString("000000");
                    output.WriteEndElement(); // hexBinary
                    output.WriteEndElement(); // structElement
                }

                // TimeValue is identical for all three cases, so there is common code to handle it.
                output.WriteStartElement("structElement");
                output.WriteStartElement("listof");

                // Whichever branch ran, the encoding must continue with a context-tag-2 group of
                // time/value pairs. This open is unconditional.
                reader.ReadOpenTag(2);
                while (!reader.PeekForCloseCS(2))
                {
                    // timeValue
                    output.WriteStartElement("struct");

                    output.WriteStartElement("structElement");
                    // Each pair's two members are decoded with the first and second children of a
                    // description nested four levels under uniqueProp, with tag argument 0.
                    var subProp = uniqueProp.Properties[0].Properties[5].Properties[0].Properties[0];
                    MoitoXml.DecodeProperty(reader, subProp, subProp.Type, output, 0);
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    subProp = uniqueProp.Properties[0].Properties[5].Properties[0].Properties[1];
                    MoitoXml.DecodeProperty(reader, subProp, subProp.Type, output, 0);
                    output.WriteEndElement(); // structElement

                    output.WriteEndElement(); // struct
                }

                output.WriteEndElement(); // listOf
                output.WriteEndElement(); // structElement
                reader.ReadCloseTag(2);

                output.WriteStartElement("structElement");
                // The trailing unsigned under context tag 3 is required and is written as
                // unsignedShort.
                output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(3).ToString());
                output.WriteEndElement(); // structElement

                output.WriteEndElement(); // struct

                if (useElementIndex)
                {
                    // Only outputs one element.
                    break;
                }
            }

            output.WriteEndElement(); // listOf
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes a list of property references into four-member structs. A required object
        /// identifier (tag 0) and a required enum (tag 1) are followed by an optional unsigned (tag
        /// 2), defaulting to 65535, and an optional object identifier (tag 3), defaulting to id
        /// 1023 and instance 0. The enum set comes from the second child of the first child of
        /// uniqueProp.
        /// </summary>
        internal static bool BACGetListOfPropRefs(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty uniqueProp)
        {
            // The schema indicates a listOf element, however, we will only ever be reading or writing
            // a single element.

            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("listof");
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");

                output.WriteStartElement("structElement");
                output.WriteStartElement("BACoid");
                ObjectIdentifier oidData = reader.ReadObjectIdentifierCS(0);
                output.WriteAttributeString("id", oidData.ObjectType.ToString());
                output.WriteString(oidData.InstanceNumber.ToString());
                output.WriteEndElement(); // BACoid

                output.WriteEndElement(); // structElement

                output.WriteStartElement("structElement");
                output.WriteStartElement("enum");
                output.WriteAttributeString("set", uniqueProp.Properties[0].Properties[1].Data);
                output.WriteString(reader.ReadEnumCS(1).ToString());
                output.WriteEndElement(); // enum

                output.WriteEndElement(); // structElement

                output.WriteStartElement("structElement");
                // PeekForClose is tested first, so an entry that ends after tag 1 takes the
                // default. For example, an entry holding only tags 0 and 1 writes 65535 here and
                // the default BACoid below.
                uint value = (!reader.PeekForClose() && (reader.PeekAtTagNumber() == 2)) ?
                    reader.ReadUnsignedCS(2) : 65535u;

                output.WriteElementString("unsignedShort", value.ToString());
                output.WriteEndElement(); // structElement

                // I don't know how to tell if the BACnet Encoding contains object data or not, so
                // program defensively here.
                uint objData;
                uint objKey;
                // The same close-then-tag check guards the optional object identifier under tag 3.
                // The defaults are assigned as numbers and formatted below like a read value.
                if (!reader.PeekForClose() && (reader.PeekAtTagNumber() == 3))
                {
                    oidData = reader.ReadObjectIdentifierCS(3);
                    objData = oidData.ObjectType;
                    objKey = oidData.InstanceNumber;
                }
                else
                {
                    objData = 1023u;
                    objKey = 0u;
                }

                output.WriteStartElement("structElement");
                output.WriteStartElement("BACoid");
                output.WriteAttributeString("id", objData.ToString());
                output.WriteString(objKey.ToString());
                output.WriteEndElement(); // BACoid

                output.WriteEndElement(); // structElement
                output.WriteEndElement(); // struct
            }

            output.WriteEndElement(); // listOf
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Writes one of two shapes, chosen by uniqueProp.Type. For List, each entry becomes a
        /// listElement holding a date (tag 0), a two-date list (tag 1) or a hexBinary (tag 2). For
        /// any other type, each entry becomes a four-member struct: a kind, then date, date-pair
        /// and octet-string slots, where only the slot matching the tag is read and the rest get
        /// fillers.
        /// </summary>
        internal static bool BACGetDateList(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty uniqueProp)
        {
            // BV# 876924-1503550-1
            // The schema indicates a listOf element, however, we will only ever be reading or writing
            // a single element.

            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            if (uniqueProp.Type.Equals(BACNetType.List))
            {
                output.WriteStartElement("list");
                while (!reader.PeekForCloseCS(tag))
                {
                    output.WriteStartElement("listElement");
                    var peek = reader.PeekAtTagNumber();
                    switch (peek)
                    {
                        case 0:
                            output.WriteElementString("date", reader.ReadDateCS(0).ToString("yyyy"));
                            break;

                        case 1:
                            output.WriteStartElement("list");
                            reader.ReadOpenTag(1);
                            output.WriteStartElement("listElement");
                            // Both ends of the range are decoded as Date by DecodeProperty, with a
                            // null description and tag argument 0, reading the next two items
                            // inside the tag-1 group.
                            MoitoXml.DecodeProperty(reader, null, BACNetType.Date, output, 0);
                            output.WriteEndElement(); // listElement
                            output.WriteStartElement("listElement");
                            MoitoXml.DecodeProperty(reader, null, BACNetType.Date, output, 0);
                            output.WriteEndElement(); // listElement
                            reader.ReadCloseTag(1);
                            output.WriteEndElement(); // listOf
                            break;

                        case 2:
                            output.WriteElementString("hexBinary", reader.ReadOctetStringCS(2).ToString());
                            break;
                    }

                    output.WriteEndElement(); // structElement
                }

                output.WriteEndElement(); // list
            }
            else
            {
                output.WriteStartElement("listof");
                while (!reader.PeekForCloseCS(tag))
                {
                    output.WriteStartElement("struct");

                    output.WriteStartElement("structElement");
                    // The kind is the peeked tag plus one: tag 0 gives 1, tag 1 gives 2, and tag 2
                    // gives 3. The peek consumes nothing, so bTag below sees the same tag.
                    output.WriteElementString("unsignedByte", (reader.PeekAtTagNumber() + 1).ToString());
                    output.WriteEndElement(); // structElement

                    var bTag = reader.PeekAtTagNumber();
                    output.WriteStartElement("structElement");
                    output.WriteElementString("date", (bTag == 0) ? reader.ReadDateCS(0).ToString("yyyy") : "*.*.*.*");
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    output.WriteStartElement("struct");
                    if (bTag == 1)
                    {
                        reader.ReadOpenTag(1);
                        output.WriteStartElement("structElement");
                        MoitoXml.DecodeProperty(reader, null, BACNetType.Date, output, 0);
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        MoitoXml.DecodeProperty(reader, null, BACNetType.Date, output, 0);
                        output.WriteEndElement(); // structElement
                        reader.ReadCloseTag(1);
                    }
                    else
                    {
                        output.WriteStartElement("structElement");
                        output.WriteElementString("date", "*.*.*.*");
                        output.WriteEndElement(); // structElement
                        output.WriteStartElement("structElement");
                        output.WriteElementString("date", "*.*.*.*");
                        output.WriteEndElement(); // structElement
                    }

                    output.WriteEndElement(); // weekNDay
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    // An octet string is consumed only for tag 2. Tags 0 and 1 write "000000".
                    output.WriteElementString("hexBinary", (bTag == 2) ? reader.ReadOctetStringCS(2).ToString() : "000000");
                    output.WriteEndElement(); // hexBinary

                    output.WriteEndElement(); // struct

                    if (useElementIndex)
                    {
                        // Only outputs one element.
                        break;
                    }
                }

                output.WriteEndElement(); // listof
            }

            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes a choice among variants tagged 0 to 5 into a struct of two members. The first is
        /// an enum holding the tag number, with its set taken from prop, and the second is a
        /// variant-specific struct. For a tag above 5, the method returns false and writes nothing,
        /// after the opening tag has been read and without reading the closing tag.
        /// </summary>
        internal static bool BACGetEventParameters(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty prop)
        {
            // This is a CHOICE.
            // BV# 946090-1745820-1 (24.0)
            bool result = false;

            reader.ReadOpenTag(tag);

            var bTag = reader.PeekAtTagNumber();
            if (bTag <= 5)
            {
                // Only the choices [0] to [5] are handled
                // Start struct result
                output.WriteStartElement("struct");

                // Read the first member
                output.WriteStartElement("structElement");
                output.WriteStartElement("enum");
                output.WriteAttributeString("set", prop.Properties[0].Properties[0].Data);
                // The enum value is the choice tag itself; for example, tag 4 writes 4.
                output.WriteString(bTag.ToString());
                output.WriteEndElement(); // enum
                output.WriteEndElement(); // structElement

                // Define the second member for further subsetting by the specific CHOICE
                output.WriteStartElement("structElement");

                switch (bTag)
                {
                    case 0: // [0] change of bitstring
                        {
                            // Variant 0 contains an unsigned (tag 0), a bit string (tag 1), and a
                            // tag-2 group of application-tagged bit strings. That group is written
                            // as a listof of bits elements and read until its closing tag.
                            reader.ReadOpenTag(0);

                            // start struct
                            output.WriteStartElement("struct");

                            output.WriteStartElement("structElement");
                            output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(0).ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            output.WriteElementString("bits", reader.ReadBitStringCS(1).ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            output.WriteStartElement("listof");
                            reader.ReadOpenTag(2);
                            while (!reader.PeekForCloseCS(2))
                            {
                                output.WriteElementString("bits", reader.ReadBitStringAP().ToString());
                            }

                            reader.ReadCloseTag(2);
                            output.WriteEndElement(); // ListOf;
                            output.WriteEndElement(); // structElement

                            output.WriteEndElement(); // struct end
                            reader.ReadCloseTag(0);
                            break;
                        }
                    case 1: // [1] change of state
                        {
                            // Variant 1 contains an unsigned and then a tag-1 group whose items
                            // each become one structElement. Inside the group, tag 0 is read as a
                            // boolean, tag 11 as an unsigned, and every other tag as a 16-bit
                            // enum, each using the peeked tag as its context number.
                            reader.ReadOpenTag(1);

                            // start struct
                            output.WriteStartElement("struct");

                            output.WriteStartElement("structElement");
                            output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(0).ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            reader.ReadOpenTag(1);

                            // start struct
                            output.WriteStartElement("struct");

                            while (!reader.PeekForCloseCS(1))
                            {
                                // start struct
                                output.WriteStartElement("structElement");

                                var bTagChoice = reader.PeekAtTagNumberCS();

                                if (bTagChoice == 0)
                                {
                                    // This boolean is written with bool.ToString, which gives True
                                    // or False, unlike the "1"/"0" written elsewhere in this file.
                                    output.WriteElementString("boolean", reader.ReadBooleanCS(bTagChoice).ToString());
                                }
                                else if (bTagChoice == 11)
                                {
                                    output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(bTagChoice).ToString());
                                }
                                else
                                {
                                    output.WriteElementString("enum", reader.ReadEnum16CS(bTagChoice).ToString());
                                }

                                output.WriteEndElement(); // structElement
                            }

                            // end struct
                            output.WriteEndElement(); // struct
                            // Tag 1 is closed twice in a row. The first close ends the inner group
                            // and the second ends the variant's own tag-1 wrapper, so their order
                            // matches the two opens above.
                            reader.ReadCloseTag(1);
                            output.WriteEndElement(); // struct element

                            output.WriteEndElement(); // struct end
                            reader.ReadCloseTag(1);
                            break;
                        }
                    case 2: // [2] change of value
                        {
                            // Variant 2 contains an unsigned and then a tag-1 group holding either
                            // a bit string under tag 0 or a REAL under tag 1. Only one of them is
                            // read.
                            reader.ReadOpenTag(2);

                            // start struct
                            output.WriteStartElement("struct");

                            output.WriteStartElement("structElement");
                            output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(0).ToString());
                            output.WriteEndElement(); // structElement

                            reader.ReadOpenTag(1);

                            output.WriteStartElement("structElement");
                            if (reader.PeekAtTagNumberCS() == 0)
                            {
                                output.WriteElementString("bits", reader.ReadBitStringCS(0).ToString());
                            }
                            else
                            {
                                output.WriteElementString("float", reader.ReadRealCS(1).AsNormalizedXmlFloat().ToString());
                            }

                            output.WriteEndElement(); // structElement

                            // The tag-1 group is closed before the variant's tag-2 wrapper.
                            // Variant 2's struct ends up with two members.
                            output.WriteEndElement(); // struct end
                            reader.ReadCloseTag(1);
                            reader.ReadCloseTag(2);

                            break;
                        }
                    case 3: // [3] command failure
                        {
                            reader.ReadOpenTag(3);

                            // start struct
                            output.WriteStartElement("struct");

                            output.WriteStartElement("structElement");
                            output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(0).ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            // The reference under tag 1 is delegated to BACGetInputReference
                            // without an element index. The description passed is the child at
                            // index 1 of the child at index 1 of prop's first child, and it must
                            // be a Struct, or that call returns false and writes nothing. Its
                            // return value is not checked here.
                            BACGetInputReference(reader, output, 1, false, 0, prop.Properties[0].Properties[1].Properties[1]);
                            output.WriteEndElement(); // structElement

                            output.WriteEndElement(); // struct end
                            reader.ReadCloseTag(3);

                            break;
                        }
                    case 4: // [4] floating limit
                        {
                            reader.ReadOpenTag(4);

                            // start struct
                            output.WriteStartElement("struct");

                            output.WriteStartElement("structElement");
                            output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(0).ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            BACGetInputReference(reader, output, 1, false, 0, prop.Properties[0].Properties[1].Properties[1]);

                            output.WriteEndElement(); // structElement

                            // remaining [2] [3] [4] are float
                            output.WriteStartElement("structElement");
                            output.WriteElementString("float", reader.ReadRealCS(2).AsNormalizedXmlFloat().ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            output.WriteElementString("float", reader.ReadRealCS(3).AsNormalizedXmlFloat().ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            output.WriteElementString("float", reader.ReadRealCS(4).AsNormalizedXmlFloat().ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteEndElement(); // struct end
                            reader.ReadCloseTag(4);
                            break;
                        }
                    case 5: // [5] out of range
                        {
                            // Variant 5 contains an unsigned followed by three REALs under tags 1,
                            // 2 and 3, each written as a float.
                            reader.ReadOpenTag(5);

                            // start struct
                            output.WriteStartElement("struct");

                            output.WriteStartElement("structElement");
                            output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(0).ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            output.WriteElementString("float", reader.ReadRealCS(1).AsNormalizedXmlFloat().ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            output.WriteElementString("float", reader.ReadRealCS(2).AsNormalizedXmlFloat().ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteStartElement("structElement");
                            output.WriteElementString("float", reader.ReadRealCS(3).AsNormalizedXmlFloat().ToString());
                            output.WriteEndElement(); // structElement

                            output.WriteEndElement(); // struct
                            reader.ReadCloseTag(5);

                            break;
                        }
                }

                // The second member and the outer struct shared by all variants are closed here.
                // result becomes true only on this path.
                output.WriteEndElement(); // structElement
                output.WriteEndElement(); // struct
                reader.ReadCloseTag(tag);
                result = true;
            }

            return result;
        }

        /// <summary>
        /// Decodes a list of entries into two-member structs. Each entry's object identifier (tag
        /// 0) comes first, and its tag-1 group of property references becomes a listof of
        /// two-member structs holding an enum and an index.
        /// </summary>
        internal static bool BACGetListOfGroupMembrs(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty uniqueProp)
        {
            // Get the data from the ReferencedObjectVariants array and put it in a ListOf Structure.
            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("listof");
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");

                output.WriteStartElement("structElement");
                ObjectIdentifier oidData = reader.ReadObjectIdentifierCS(0);
                output.WriteStartElement("BACoid");
                output.WriteAttributeString("id", oidData.ObjectType.ToString());
                output.WriteString(oidData.InstanceNumber.ToString());
                output.WriteEndElement(); // BACoid
                output.WriteEndElement(); // structElement

                reader.ReadOpenTag(1); // ReferencedPropertyVariants
                output.WriteStartElement("structElement");
                output.WriteStartElement("listof");
                while (!reader.PeekForCloseCS(1))
                {
                    // ReferencedPropertyVariants Element
                    output.WriteStartElement("struct");
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("enum");
                    // The enum set name is four levels down the description: first child, second
                    // child, first child, first child.
                    output.WriteAttributeString("set", uniqueProp.Properties[0].Properties[1].Properties[0].Properties[0].Data);
                    output.WriteString(reader.ReadEnumCS(0).ToString());
                    output.WriteEndElement(); // enum
                    output.WriteEndElement(); // structElement

                    output.WriteStartElement("structElement");
                    // The index under tag 1 is optional and defaults to 0xFFFF, written as 65535.
                    // PeekForCloseCS(1) is tested first so that the group's own closing tag, which
                    // also carries number 1, is not taken for the index.
                    output.WriteElementString(
                        "unsignedShort",
                        (!reader.PeekForCloseCS(1) && (reader.PeekAtTagNumber() == 1)) ? reader.ReadUnsignedCS(1).ToString() : Convert.ToUInt32(0xFFFF).ToString());
                    output.WriteEndElement(); // structElement
                    output.WriteEndElement(); // struct
                }

                output.WriteEndElement(); // listof
                output.WriteEndElement(); // structElement

                reader.ReadCloseTag(1);
                output.WriteEndElement(); // struct
                if (useElementIndex)
                {
                    break;
                }
            }

            output.WriteEndElement(); // listof
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Writes an array whose length is the count parsed from uniqueProp.Data, not found by
        /// peeking for the closing tag, so the encoding must hold at least that many items. Each
        /// entry becomes a struct of the choice tag, as unsignedByte, and a numeric value.
        /// </summary>
        internal static bool BACGetEventTimeStamps(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty uniqueProp)
        {
            // This is a CHOICE.
            if (useElementIndex && (elementIndex == 0)) // Don't know what to do in this case? Get out!
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("array");
            var i = 0;
            // The count is parsed again on every pass. For example, Data "3" reads three entries,
            // and a null Data converts to 0, giving an empty array.
            while (i < Convert.ToInt32(uniqueProp.Data))
            {
                // CHOICE to struct
                output.WriteStartElement("struct");

                output.WriteStartElement("structElement");
                output.WriteStartElement("unsignedByte");
                output.WriteString(reader.PeekAtTagNumber().ToString());
                output.WriteEndElement(); //unsignedByte
                output.WriteEndElement(); // structElement

                output.WriteStartElement("structElement");
                // value starts at 0 and stays 0 when the checked date or time field is 255. A
                // timestamp in that state is therefore written as 0.
                var value = (uint)0;
                var bTag = reader.PeekAtTagNumber();
                switch (bTag)
                {
                    case 0:
                        var lttime = reader.ReadTimeCS(0);
                        // Only the hour is checked for a time-only choice. An hour of 255 skips
                        // the conversion and writes 0 as unsignedLong.
                        if (lttime.Hour != 255)
                        {
                            // A time only is counted from 1 January 1970
                            value = MoitoXml.DateTime2Timestamp(new BACnetDate(70, 1, 1, 4), lttime);
                        }

                        output.WriteElementString("unsignedLong", value.ToString());
                        break;

                    case 1:
                        // Choice tag 1 is written as its raw unsigned value, with no conversion.
                        output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(1).ToString());
                        break;

                    case 2:
                        // Choice [2] wraps an application-tagged date and time, and its closing
                        // tag is read before the next iteration peeks.
                        reader.ReadOpenTag(2);
                        var ltDate = reader.ReadDateAP();
                        var ltTime = reader.ReadTimeAP();
                        reader.ReadCloseTag(2);

                        // Conversion needs both the month and the hour to differ from 255. If
                        // either is 255, the value written is 0.
                        if (ltDate.Month != 255 && ltTime.Hour != 255)
                        {
                            value = MoitoXml.DateTime2Timestamp(ltDate, ltTime);
                        }

                        output.WriteElementString("unsignedLong", value.ToString());
                        break;
                }

                output.WriteEndElement(); // structElement

                output.WriteEndElement(); // struct
                // With useElementIndex, the loop exits after the first entry, before i++,
                // regardless of the count.
                if (useElementIndex)
                {
                    break;
                }

                i++;
            }

            output.WriteEndElement(); // array
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes a list of destination entries. Each entry becomes a struct of eleven members
        /// when the recipient choice is tag 0 or 1: three decoded fields, the recipient's five
        /// members, and three more decoded fields. An element index of 0 is refused before anything
        /// is read.
        /// </summary>
        internal static bool BACGetDestinationList(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty prop)
        {
            // BV# 946090-1745812-1 (24.0)
            if (useElementIndex && (elementIndex == 0))
            {
                return false;
            }

            reader.ReadOpenTag(tag);
            output.WriteStartElement("listof");
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");

                // [0] valid_days
                output.WriteStartElement("structElement");
                var uProp = prop.Properties[0].Properties[0];
                // The two bit strings pass descriptions from prop with tag argument 0. The time,
                // unsigned and boolean fields pass a null description and rely on the given type
                // alone.
                MoitoXml.DecodeProperty(reader, uProp, BACNetType.BitString, output, 0);
                output.WriteEndElement(); // structElement

                // [1] from_time
                output.WriteStartElement("structElement");
                MoitoXml.DecodeProperty(reader, null, BACNetType.Time, output, 0);
                output.WriteEndElement(); // structElement

                // [2] to_time
                output.WriteStartElement("structElement");
                MoitoXml.DecodeProperty(reader, null, BACNetType.Time, output, 0);
                output.WriteEndElement(); // structElement

                // [3] recipient
                BACRecipientListDecode(reader, output);

                // [4] process identifier
                output.WriteStartElement("structElement");
                // The recipient decoded just before this wrote its members straight into this
                // struct, not into a nested one. The process identifier therefore follows them as
                // a sibling.
                MoitoXml.DecodeProperty(reader, null, BACNetType.ULong, output, 0);
                output.WriteEndElement(); // structElement

                // [5] issue confirmed notification
                output.WriteStartElement("structElement");
                MoitoXml.DecodeProperty(reader, null, BACNetType.Boolean, output, 0);
                output.WriteEndElement(); // structElement

                // [6] transitions
                output.WriteStartElement("structElement");
                // Index 10 matches this member's position among the eleven members written into
                // the struct.
                uProp = prop.Properties[0].Properties[10];
                MoitoXml.DecodeProperty(reader, uProp, BACNetType.BitString, output, 0);
                output.WriteEndElement(); // structElement

                output.WriteEndElement(); // struct
                if (useElementIndex)
                {
                    break;
                }
            }

            output.WriteEndElement();
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Writes a recipient choice as five sibling structElements (a kind enum with set "526", an
        /// instance, a port, a four-byte address array and a network) without opening a struct, so
        /// callers provide the wrapper. Tag 0 reads an object identifier; tag 1 reads a group
        /// holding an application-tagged unsigned and an octet string. Any other tag reads and
        /// writes nothing.
        /// </summary>
        private static void BACRecipientListDecode(BACnetReader reader, XmlWriter output)
        {
            var bTag = reader.PeekAtTagNumber();
            switch (bTag)
            {
                case 0: // BACnetRecipient: choice Device [0] BACnetObjectIdentifier
                    // Recipient to output, begin with enum
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("enum");
                    output.WriteAttributeString("set", "526");
                    output.WriteString(bTag.ToString());
                    output.WriteEndElement(); // enum
                    output.WriteEndElement(); // structElement

                    // device id instance
                    output.WriteStartElement("structElement");
                    // Only InstanceNumber is kept; the object type read with it is dropped, and
                    // the remaining three members are zeros.
                    output.WriteElementString("unsignedLong", reader.ReadObjectIdentifierCS(0).InstanceNumber.ToString());
                    output.WriteEndElement(); // structElement

                    // port
                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedShort", "0");
                    output.WriteEndElement(); // structElement

                    // Address
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("array");
                    output.WriteElementString("unsignedByte", "0");
                    output.WriteElementString("unsignedByte", "0");
                    output.WriteElementString("unsignedByte", "0");
                    output.WriteElementString("unsignedByte", "0");
                    output.WriteEndElement(); // array
                    output.WriteEndElement(); // structElement

                    // network
                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedShort", "0");
                    output.WriteEndElement(); // structElement
                    break;
                case 1:
                    reader.ReadOpenTag(1);
                    // dNet is written into the port slot in both branches below. The network slot
                    // is computed separately from the address bytes.
                    var dNet = reader.ReadUnsignedAP();
                    var dAdr = reader.ReadOctetStringAP();

                    // A one-byte address gives kind 2, with that byte first and three zero bytes
                    // after it. For example, address {5} writes 5, 0, 0, 0.
                    if (dAdr.Length == 1)
                    {
                        // MS/TP LAN or Remote Station
                        output.WriteStartElement("structElement");
                        output.WriteStartElement("enum");
                        output.WriteAttributeString("set", "526");
                        output.WriteString("2");
                        output.WriteEndElement(); // enum
                        output.WriteEndElement(); // structElement

                        // device id instance
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedLong", "0");
                        output.WriteEndElement(); // structElement

                        // port
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedShort", dNet.ToString());
                        output.WriteEndElement(); // structElement

                        // Address
                        output.WriteStartElement("structElement");
                        output.WriteStartElement("array");
                        output.WriteElementString("unsignedByte", dAdr[0].ToString());
                        output.WriteElementString("unsignedByte", "0");
                        output.WriteElementString("unsignedByte", "0");
                        output.WriteElementString("unsignedByte", "0");
                        output.WriteEndElement(); // array
                        output.WriteEndElement(); // structElement
                    }
                    else
                    {
                        output.WriteStartElement("structElement");
                        output.WriteStartElement("enum");
                        output.WriteAttributeString("set", "526");
                        output.WriteString("1");
                        output.WriteEndElement(); // enum
                        output.WriteEndElement(); // structElement

                        // device id instance
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedLong", "0");
                        output.WriteEndElement(); // structElement

                        // port
                        output.WriteStartElement("structElement");
                        output.WriteElementString("unsignedShort", dNet.ToString());
                        output.WriteEndElement(); // structElement

                        // Address
                        output.WriteStartElement("structElement");
                        output.WriteStartElement("array");
                        // Any other address length gives kind 1. An empty address writes four 255
                        // bytes, and a non-empty one copies its first four bytes.
                        if (dAdr.Length != 0)
                        {
                            output.WriteElementString("unsignedByte", dAdr[0].ToString());
                            output.WriteElementString("unsignedByte", dAdr[1].ToString());
                            output.WriteElementString("unsignedByte", dAdr[2].ToString());
                            output.WriteElementString("unsignedByte", dAdr[3].ToString());
                        }
                        else
                        {
                            output.WriteElementString("unsignedByte", "255");
                            output.WriteElementString("unsignedByte", "255");
                            output.WriteElementString("unsignedByte", "255");
                            output.WriteElementString("unsignedByte", "255");
                        }

                        output.WriteEndElement(); // array
                        output.WriteEndElement(); // structElement
                    }

                    // network
                    output.WriteStartElement("structElement");
                    var network = "0";
                    // Only a six-byte address yields a network number, built from bytes 5 and 4 by
                    // BitConverter.ToUInt16. On a little-endian host, byte 4 becomes the high
                    // byte, so bytes 0x12 and 0x34 at positions 4 and 5 give 0x1234, which is
                    // 4660. Every other length writes 0.
                    if (dAdr.Length == 6)
                    {
                        network = BitConverter.ToUInt16(
                            new[] { dAdr[5], dAdr[4] },
                            0).ToString();
                    }

                    output.WriteElementString("unsignedShort", network);
                    output.WriteEndElement(); // structElement

                    reader.ReadCloseTag(1);
                    break;
            }
        }

        /// <summary>
        /// Wraps each recipient written by BACRecipientListDecode in its own struct inside a
        /// listof. Only element index 0 is refused; useElementIndex does not stop this loop early.
        /// </summary>
        internal static bool BACGetRecipientList(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex)
        {
            // BV# 876925-783448-1
            // Doesn't directly agree with schema. Doesn't break becuase a schema
            // doesn't exist for these interior types. Schema search is going to
            // fail becuase it defines a ListOf.

            if (useElementIndex && (elementIndex == 0))
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("listof");
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");
                BACRecipientListDecode(reader, output);
                output.WriteEndElement();
            }

            output.WriteEndElement();
            reader.ReadCloseTag(tag);

            return true;
        }

        internal static bool BACGetTimeOfLastRestart(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty prop)
        {
            // *** Also see BACGetLastRestoreTime depending upon what version DDF your device supports

            // BV# 876924-783498-1
            reader.ReadOpenTag(tag);

            // The whole value inside the tag is passed to DecodeProperty as a Struct with tag
            // argument 2 and prop as its description. Nothing is written here directly.
            MoitoXml.DecodeProperty(reader, prop, BACNetType.Struct, output, 2);

            reader.ReadCloseTag(tag);

            return true;
        }

        // ReSharper disable once UnusedMember.Global
        internal static bool BACGetLastRestoreTime(
            BACnetReader reader,
            XmlWriter output,
            byte tag)
        {
            // *** Also see BACGetTimeofLastRestart depending upon what version DDF your device supports

            reader.ReadOpenTag(tag);
            var bWorked = true;

            // A three-way choice written inside one struct: tag 0 gives a time, tag 1 gives an
            // unsigned, and a tag-2 group gives an application date and time as two members. Any
            // other tag writes an empty struct and returns false, but the closing tag is still
            // read.
            var bChoice = reader.PeekAtTagNumber();
            output.WriteStartElement("struct");
            switch (bChoice)
            {
                case 0:
                    output.WriteStartElement("structElement");
                    output.WriteElementString("time", reader.ReadTimeCS(0).ToString());
                    output.WriteEndElement(); // structElement
                    break;
                case 1:
                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(1).ToString());
                    output.WriteEndElement(); // structElement
                    break;
                case 2:
                    // The tag-2 group wraps application-tagged items, so AP reads are used between
                    // its open and close.
                    reader.ReadOpenTag(2);
                    output.WriteStartElement("structElement");
                    output.WriteElementString("date", reader.ReadDateAP().ToString("yyyy"));
                    output.WriteEndElement(); // structElement
                    output.WriteStartElement("structElement");
                    output.WriteElementString("time", reader.ReadTimeAP().ToString());
                    output.WriteEndElement(); // structElement
                    reader.ReadCloseTag(2);

                    break;
                default:
                    bWorked = false;
                    break;
            }

            output.WriteEndElement(); // struct

            reader.ReadCloseTag(tag);

            return bWorked;
        }

        // ReSharper disable once UnusedMember.Global
        internal static bool BACGetActiveCOVSubscriptionList(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty prop)
        {
            // BV# 876924-831385-1
            if (useElementIndex && (elementIndex == 0))
            {
                return false;
            }

            // Each entry becomes a five-member struct: a nested struct from the tag-0 group, a
            // nested struct from the tag-1 group, a boolean (tag 2), an unsigned (tag 3), and a
            // float (tag 4) that is "0" when absent. An element index of 0 is refused first.
            reader.ReadOpenTag(tag);
            output.WriteStartElement("listof");
            while (!reader.PeekForCloseCS(tag))
            {
                output.WriteStartElement("struct");

                reader.ReadOpenTag(0);
                output.WriteStartElement("structElement");
                output.WriteStartElement("struct");
                // Tag 0 is opened twice: the outer group, then an inner tag-0 group. The inner
                // group may hold an object identifier under tag 0 and, checked separately, a tag-1
                // group with an application unsigned and octet string, so the nested struct varies
                // in length.
                reader.ReadOpenTag(0);
                if (reader.PeekAtTagNumberCS() == 0)
                {
                    output.WriteStartElement("structElement");
                    output.WriteStartElement("BACoid");
                    ObjectIdentifier oidData = reader.ReadObjectIdentifierCS(0);
                    output.WriteAttributeString("id", oidData.ObjectType.ToString());
                    output.WriteString(oidData.InstanceNumber.ToString());
                    output.WriteEndElement(); // BACoid
                    output.WriteEndElement(); // structElement
                }

                if (reader.PeekAtTagNumberCS() == 1)
                {
                    reader.ReadOpenTag(1);
                    output.WriteStartElement("structElement");
                    output.WriteElementString("unsignedShort", reader.ReadUnsignedAP().ToString());
                    output.WriteEndElement(); // structElement
                    output.WriteStartElement("structElement");
                    output.WriteElementString("hexBinary", reader.ReadOctetStringAP().ToString());
                    output.WriteEndElement(); // structElement
                    reader.ReadCloseTag(1);
                }

                // The first close ends the inner group. An unsigned under tag 1 then follows
                // inside the outer group, before that group's own close.
                reader.ReadCloseTag(0);
                output.WriteStartElement("structElement");
                output.WriteElementString("unsignedLong", reader.ReadUnsignedCS(1).ToString());
                output.WriteEndElement(); // structElement
                reader.ReadCloseTag(0);
                output.WriteEndElement(); // structElement
                output.WriteEndElement(); // struct

                reader.ReadOpenTag(1);
                output.WriteStartElement("structElement");
                output.WriteStartElement("struct");
                output.WriteStartElement("structElement");
                output.WriteStartElement("BACoid");
                ObjectIdentifier oidObject = reader.ReadObjectIdentifierCS(0);
                output.WriteAttributeString("id", oidObject.ObjectType.ToString());
                output.WriteString(oidObject.InstanceNumber.ToString());
                output.WriteEndElement(); // BACoid

                output.WriteEndElement(); // structElement
                output.WriteStartElement("structElement");
                output.WriteStartElement("enum");
                output.WriteAttributeString("set", prop.Properties[0].Properties[1].Properties[1].Data);
                output.WriteString(reader.ReadEnum16CS(1).ToString());
                output.WriteEndElement(); // enum

                output.WriteEndElement(); // structElement
                output.WriteStartElement("structElement");
                output.WriteElementString(
                    "unsignedShort",
                    (reader.PeekAtTagNumberCS() == 2) ? reader.ReadUnsignedCS(2).ToString() : 0xFFFF.ToString());
                output.WriteEndElement(); // structElement

                output.WriteEndElement(); // struct
                reader.ReadCloseTag(1);
                output.WriteStartElement("structElement");
                // This boolean uses bool.ToString, giving True or False.
                output.WriteElementString("boolean", reader.ReadBooleanCS(2).ToString());
                output.WriteEndElement(); // structElement

                output.WriteStartElement("structElement");
                output.WriteElementString("unsignedShort", reader.ReadUnsignedCS(3).ToString());
                output.WriteEndElement(); // structElement

                output.WriteStartElement("structElement");
                output.WriteElementString("float", reader.PeekAtTagNumberCS() == 4 ? reader.ReadRealCS(4).AsNormalizedXmlFloat().ToString() : "0");
                output.WriteEndElement(); // structElement

                output.WriteEndElement(); // struct
            }

            output.WriteEndElement(); // ListOf
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Decodes one reference into a four-member struct: an object identifier (tag 0), an enum
        /// (tag 1) whose set comes from prop.Properties[1], an optional unsigned (tag 2) defaulting
        /// to 0xffff, and an optional object identifier (tag 3) defaulting to id 1023 and instance
        /// 0. If prop is not a Struct or an element index is requested, the method returns false
        /// without reading.
        /// </summary>
        internal static bool BACGetInputReference(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty prop)
        {
            // This is a complex in a set rule, and only valid from a set.
            if ((prop.Type != BACNetType.Struct) || useElementIndex)
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            output.WriteStartElement("struct");

            // Read the first struct element
            output.WriteStartElement("structElement");
            output.WriteStartElement("BACoid");
            ObjectIdentifier oidData = reader.ReadObjectIdentifierCS(0);
            output.WriteAttributeString("id", oidData.ObjectType.ToString());
            output.WriteString(oidData.InstanceNumber.ToString());
            output.WriteEndElement(); // BACoid
            output.WriteEndElement(); // structElement

            // Read the second struct element
            output.WriteStartElement("structElement");
            output.WriteStartElement("enum");
            output.WriteAttributeString("set", prop.Properties[1].Data);
            output.WriteString(reader.ReadEnum16CS(1).ToString());
            output.WriteEndElement(); // enum
            output.WriteEndElement(); // structElement

            // Read the third struct element
            output.WriteStartElement("structElement");
            // The element name follows the type of the third child: ULong gives unsignedLong, and
            // UShort gives unsignedShort.
            switch (prop.Properties[2].Type)
            {
                case BACNetType.ULong:
                    output.WriteStartElement("unsignedLong");
                    break;
                case BACNetType.UShort:
                    output.WriteStartElement("unsignedShort");
                    break;
            }

            // Tag 2 is read only when the next item is not a closing tag and carries number 2.
            // Otherwise 0xffff is written as 65535.
            output.WriteString(
                (reader.PeekForClose() || (reader.PeekAtTagNumber() != 2)) ?
                Convert.ToUInt32(0xffff).ToString() : reader.ReadUnsignedCS(2).ToString());

            output.WriteEndElement(); // unsignedLong or unsignedShort
            output.WriteEndElement(); // structElement

            // I don't know how to tell if the BACnet Encoding contains object data or not, so
            // program defensively here.
            output.WriteStartElement("structElement");
            output.WriteStartElement("BACoid");
            if (!reader.PeekForClose() && (reader.PeekAtTagNumber() == 3))
            {
                oidData = reader.ReadObjectIdentifierCS(3);
                output.WriteAttributeString("id", oidData.ObjectType.ToString());
                output.WriteString(oidData.InstanceNumber.ToString());
            }
            else
            {
                output.WriteAttributeString("id", "1023");
                // The filler instance is formatted with the invariant culture; the other numbers
                // in this file use the parameterless ToString.
                output.WriteString(0.ToString(CultureInfo.InvariantCulture));
            }

            output.WriteEndElement(); // BACoid
            output.WriteEndElement(); // structElement

            output.WriteEndElement(); // struct

            reader.ReadCloseTag(tag);

            return true;
        }

        // ReSharper disable once UnusedMember.Global
        internal static bool BACGetObjectPropertyReference(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty prop)
        {
            // This is a complex in a set rule, and only valid from a set.
            if ((prop.Type != BACNetType.Struct) || useElementIndex)
            {
                return false;
            }

            // Writes the same first three members as BACGetInputReference, without the fourth
            // object identifier. BACGetListOfObjectPropertyReference calls it once per entry.
            reader.ReadOpenTag(tag);
            output.WriteStartElement("struct");

            // Read the first struct element
            output.WriteStartElement("structElement");
            output.WriteStartElement("BACoid");
            ObjectIdentifier oidData = reader.ReadObjectIdentifierCS(0);
            output.WriteAttributeString("id", oidData.ObjectType.ToString());
            output.WriteString(oidData.InstanceNumber.ToString());
            output.WriteEndElement(); // BACoid
            output.WriteEndElement(); // structElement

            // Read the second struct element
            output.WriteStartElement("structElement");
            output.WriteStartElement("enum");
            output.WriteAttributeString("set", prop.Properties[1].Data);
            output.WriteString(reader.ReadEnum16CS(1).ToString());
            output.WriteEndElement(); // enum
            output.WriteEndElement(); // structElement

            // Read the third struct element
            output.WriteStartElement("structElement");
            switch (prop.Properties[2].Type)
            {
                case BACNetType.ULong:
                    output.WriteStartElement("unsignedLong");
                    break;
                case BACNetType.UShort:
                    output.WriteStartElement("unsignedShort");
                    break;
            }

            output.WriteString((reader.PeekForClose() || (reader.PeekAtTagNumber() != 2)) ? Convert.ToUInt32(0xffff).ToString() : reader.ReadUnsignedCS(2).ToString());
            output.WriteEndElement(); // unsignedLong or unsignedShort
            output.WriteEndElement(); // structElement

            output.WriteEndElement(); // struct
            reader.ReadCloseTag(tag);

            return true;
        }

        /// <summary>
        /// Accepts only a ListOf or Struct description and never an element index, refusing other
        /// calls before reading. For ListOf, each entry is decoded by BACGetObjectPropertyReference
        /// with the first child as its description. For Struct, a single reference under tag 0 is
        /// decoded with prop itself.
        /// </summary>
        internal static bool BACGetListOfObjectPropertyReference(
            BACnetReader reader,
            XmlWriter output,
            byte tag,
            bool useElementIndex,
            ushort elementIndex,
            UniqueProperty prop)
        {
            // Schema says this will be a ListOf Struct, with each element of the ListOf
            // being a Struct.

            // Set this up for defensive programming.
            if (useElementIndex || ((prop.Type != BACNetType.ListOf) && (prop.Type != BACNetType.Struct)))
            {
                return false;
            }

            reader.ReadOpenTag(tag);

            // Set this up for defensive programming
            if (prop.Type == BACNetType.ListOf)
            {
                output.WriteStartElement("listof");

                var i = 0;
                while (!reader.PeekForCloseCS(tag))
                {
                    // The entry's position, cast to byte, becomes its tag, so the third entry is
                    // read under context tag 2. Past 255 entries the unchecked cast wraps back to
                    // 0.
                    BACGetObjectPropertyReference(reader, output, (byte)i, useElementIndex, elementIndex, prop.Properties[0]);
                    ++i;
                }

                output.WriteEndElement(); // listOf
            }
            else
            {
                // The single reference is read under tag 0 inside the outer tag, and no listof
                // wrapper is written.
                BACGetObjectPropertyReference(reader, output, 0, useElementIndex, elementIndex, prop);
            }

            reader.ReadCloseTag(tag);

            return true;
        }

        #endregion External Interface

    }
}
