/*
 * Converts a binary MOI archive into an XML document. ConvertToXml loads a class cache XML into a
 * table of class definitions indexed by class id, reads the whole MOI stream into memory, skips
 * the header and the device name, and splits the rest into length-prefixed object records. Each
 * record goes to DecodeObjectAttributes, which walks its tagged attribute list and writes typed
 * XML for each value through DecodeSpecialAttribute or the recursive DecodeProperty. Shared fields
 * track the object and attribute being decoded, so warnings and errors can name them. refList
 * collects one reference string per object, and these are added as ref attributes once all objects
 * are written.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.MoiConversions
{
    /// <summary>
    /// Performs the conversion of a Garvevex MOI file to an MOI.XML file.
    /// </summary>
    internal class MoitoXml
    {
        private byte moiMajorVersion;
        private byte moiMajorVersionByte;
        private byte moiMinorVersion;
        private byte minorVersion;
        private byte majorVersion;
        private ushort deviceClass;
        private ushort numOfObjects;
        /// <summary>
        /// Offset into the in-memory archive of the next object record. It advances by each
        /// record's total length, header included.
        /// </summary>
        private int currentByte;
        /// <summary>
        /// Object instance and attribute id of the failure that stopped decoding. They are set only
        /// in DecodeObjectAttributes' catch block and copied to ConvertToXml's out parameters in
        /// its finally block.
        /// </summary>
        private uint errorObj;
        private ushort errorAttr;
        /// <summary>
        /// Instance number of the object being decoded, or null when its identifier was given only
        /// as a class enumeration. LogAttributeWarning and the error handler both read it.
        /// </summary>
        private uint? currentObj;
        /// <summary>
        /// Class id of the object being decoded, copied into each logged warning.
        /// </summary>
        private int currentObjClass;
        /// <summary>
        /// Attribute id being decoded, read by LogAttributeWarning and by the error handler in
        /// DecodeObjectAttributes.
        /// </summary>
        private ushort currentAttrId;
        /// <summary>
        /// Class definitions indexed directly by the class id from each record header. A null slot
        /// means objects of that class are skipped.
        /// </summary>
        private BACNetClass[] classTable;

        public MoitoXml()
        {
        }

        /// <summary>
        /// Warnings from the latest conversion. The list is cleared at the start of ConvertToXml
        /// and grows whenever DecodeProperty reports a warning other than None.
        /// </summary>
        public List<AttributeWarning> Warnings { get; } = new List<AttributeWarning>();

        /// <summary>
        /// When true, a Float property whose stored value carries an integer tag is written as
        /// integer text with an AutoConvertType warning, instead of ending the conversion.
        /// </summary>
        public bool RecoveryMode { get; set; }

        /// <summary>
        /// Returns Succeeded, or BadResponse when the archive cannot be read or a record is
        /// malformed or fails to decode. Every path that enters the try block ends in the finally
        /// block, which saves outDoc to xmlFileStream, so a partial result is written even on
        /// failure. outDoc should have no root yet, because the objects element is appended to it
        /// and later read back as its DocumentElement.
        /// </summary>
        internal Status ConvertToXml(Stream moiFileStream, Stream xmlFileStream, Stream classCacheFileStream, out string errorObjRef, out ushort errorAttrNum, XmlDocument outDoc)
        {
            // Stays Succeeded unless a record check or a decoding failure sets BadResponse. Only
            // Succeeded lets the finally block add ref attributes.
            var stat = Status.Succeeded;

            // initialize outputs for warning
            errorObjRef = "0";
            errorAttrNum = 0;

            // load the xml class cache
            var classCacheXmlDoc = new XmlDocument();
            // A null resolver keeps the cache load from fetching external DTDs or entities.
            classCacheXmlDoc.XmlResolver = null;
            classCacheXmlDoc.Load(classCacheFileStream);

            // clear the warnings
            // If this is a re-convert, this needs to happen before any potential returns
            Warnings.Clear();

            // clear the ref ids used
            refList.Clear();


            // convert xml class structure to class table
            classTable = XmltoClass.XmlToClassTable(classCacheXmlDoc);

            // instantiate TMX class
            classTable[127] = XmltoClass.XmlToClassInstance(classCacheXmlDoc, 575);

            // Slot 127 is replaced by the definition the cache gives for 575 and then renumbered,
            // so the classid written for its objects reads 127. A null lookup leaves the slot
            // empty, and objects with class id 127 are then skipped.
            if (classTable[127] != null)
            {
                classTable[127].ClassId = 127;    // must be set after instatiation
            }

            // Build XML
            var writer = XmlWriter.Create(outDoc.CreateNavigator().AppendChild(), wSettings);
            // The writer appends into outDoc. Everything in this try block, including the early
            // return on a read failure, ends in the finally block that closes the writer and saves
            // outDoc.
            try
            {
                // document element
                writer.WriteStartElement("objects", "http://solretra.com/GarvevexIII/2002/3/Core");

                byte[] iByte;

                // The whole archive is buffered so that records can be addressed by absolute
                // offset.
                try
                {
                    // read whole moi into memory
                    iByte = ReadMoiFile(moiFileStream);
                }
                catch (BACnetException)
                {
                    // The outer finally still runs after this return. stat is still Succeeded
                    // there, so it closes the writer (which also ends the open objects element),
                    // finds no child objects to tag, and saves that document before BadResponse
                    // reaches the caller.
                    writer.Close();
                    return Status.BadResponse;
                }

                // check for empty archive
                if (iByte.Length <= deviceNameByte)
                {
                    // empty archive; do nothing
                }
                else
                {
                    // read values from header
                    moiMajorVersion = iByte[moiMajorVersionByte];
                    // Only archives longer than deviceNameByte (12 bytes) reach here; shorter ones
                    // yield an objects element with no children. The header fields are single
                    // bytes at the fixed offsets declared at the end of the class.
                    moiMinorVersion = iByte[moiMinorVersionByte];
                    majorVersion = iByte[majorVersionByte];
                    minorVersion = iByte[minorVersionByte];

                    // BitConverter reads in the host's byte order. On little-endian machines, the
                    // ushort at offset 6 is byte 6 plus byte 7 times 256.
                    deviceClass = BitConverter.ToUInt16(iByte, deviceClassByte);
                    // A count of zero is not treated as an empty archive: the record loop then
                    // runs until the buffer is used up.
                    numOfObjects = BitConverter.ToUInt16(iByte, numOfObjectsByte);

                    // find 2 contiguous 0 bytes after device name
                    int i;
                    // Scans in two-byte steps from offset 12 for a 0x00 0x00 pair, so the name is
                    // read as two-byte units. If no pair exists, i stops at or past the last byte,
                    // leaving currentByte beyond the buffer. With a non-zero object count the
                    // first record check then fails; with a zero count no records are read.
                    for (i = deviceNameByte; i + 1 < iByte.Length && (iByte[i] != 0 || iByte[i + 1] != 0); i += 2)
                    {
                    }

                    // Skips the two terminator bytes. For example, a terminator at offsets 20 and
                    // 21 puts the first record at offset 22.
                    currentByte = i + 2;

                    int j;
                    // Runs numOfObjects times or, when that count is 0, until currentByte reaches
                    // the end of the buffer.
                    for (j = 0; (j < numOfObjects) || ((numOfObjects == 0) && currentByte < iByte.Length); j++)
                    {
                        // Each record needs at least its 6-byte short header. The long cast keeps
                        // currentByte + 6 from overflowing int.
                        if (currentByte < 0 || (long)currentByte + 6 > iByte.Length)
                        {
                            stat = Status.BadResponse;
                            break;
                        }

                        // Short header layout: bytes 0–1 hold the total record length and bytes
                        // 2–3 the class id. Bytes 4–5 are copied but not read here.
                        byte[] tmpbuf = new byte[6];
                        Buffer.BlockCopy(iByte, currentByte, tmpbuf, 0, 6);

                        ushort objClassId;
                        byte[] objectBuf;

                        // if first length is 0, use extended length
                        ushort len = BitConverter.ToUInt16(tmpbuf, 0);
                        // A zero length selects the 10-byte long header: two zero bytes, a 4-byte
                        // total length, a 2-byte class id, then two bytes not read here.
                        if (len == 0)
                        {
                            // The whole 10-byte long header must fit in the buffer before any of
                            // it is read.
                            if ((long)currentByte + 10 > iByte.Length)
                            {
                                stat = Status.BadResponse;
                                break;
                            }

                            tmpbuf = new byte[8];

                            // copy extended length field
                            Buffer.BlockCopy(iByte, currentByte + 2, tmpbuf, 0, 8);
                            uint extLength = BitConverter.ToUInt32(tmpbuf, 0);
                            // In the long header the length sits at record offset 2 and the class
                            // id at offset 6, which are tmpbuf offsets 0 and 4.
                            objClassId = BitConverter.ToUInt16(tmpbuf, 4);

                            // The stored length counts the 10-byte header. For example, extLength
                            // 30 gives a 20-byte body copied from currentByte + 10, and
                            // currentByte then advances by 30. A length below 10 or past the
                            // buffer end stops the loop with BadResponse.
                            if (extLength < 10 || extLength > (long)iByte.Length - currentByte)
                            {
                                stat = Status.BadResponse;
                                break;
                            }

                            // allocate buffer for object
                            objectBuf = new byte[extLength - 10];

                            // copy object into new buffer
                            Buffer.BlockCopy(iByte, currentByte + 10, objectBuf, 0, objectBuf.Length);

                            // update current byte
                            currentByte += (int)extLength;
                        }
                        else
                        {
                            // In the short form the length also includes its 6-byte header: len 26
                            // yields a 20-byte body starting at currentByte + 6.
                            objClassId = BitConverter.ToUInt16(tmpbuf, 2);

                            // A len of 1 to 5 would give a negative body size, and a len past the
                            // buffer end would read beyond the buffer, so both stop the loop.
                            if (len < 6 || len > (long)iByte.Length - currentByte)
                            {
                                stat = Status.BadResponse;
                                break;
                            }

                            // allocate buffer for object
                            objectBuf = new byte[len - 6];

                            // copy object into new buffer
                            Buffer.BlockCopy(iByte, currentByte + 6, objectBuf, 0, objectBuf.Length);

                            // update current byte
                            currentByte += len;
                        }

                        // Each record gets its own reader over just its body, so decoding one
                        // record can never read into the next.
                        BACnetReader reader = new BACnetReader(objectBuf);
                        try
                        {
                            // The class id indexes classTable directly. A null entry means the
                            // record is skipped, with no output element and no refList entry.
                            var bacClass = classTable[objClassId];

                            if (bacClass != null)
                            {
                                // Either writes one complete object element into the same writer
                                // that holds the objects element, or throws.
                                DecodeObjectAttributes(reader, bacClass, writer);
                            }
                        }
                        catch (BACnetException)
                        {
                            // Failures arrive here already relabelled by DecodeObjectAttributes,
                            // which has also set errorObj and errorAttr. Conversion stops at the
                            // first failing record.
                            stat = Status.BadResponse;
                            break;
                        }

                        // Flushing after each record pushes the finished object into outDoc.
                        writer.Flush();
                    }

                    // output document footers
                    writer.WriteEndElement();
                }
            }
            finally
            {
                // Closing the writer commits all written nodes into outDoc. This must happen
                // before the ref pass below walks outDoc's children.
                writer.Flush();
                writer.Close();


                // Add ref attribute values
                int i = 0;
                // Refs are attached by position. DecodeObjectAttributes adds one refList entry per
                // object element: either the string read from attribute 0x7f0f or an empty string.
                // The i-th child object therefore receives the i-th entry.
                if (stat == Status.Succeeded)
                {
                    foreach (XmlNode node in outDoc.DocumentElement.ChildNodes)
                    {
                        //create auto attribute
                        var attribute = outDoc.CreateAttribute("ref");
                        attribute.Value = refList[i++];

                        //add as attribute to node
                        if (attribute.Value != null && !attribute.Value.Equals(""))
                        {
                            // Empty entries produce no ref attribute.
                            node.Attributes.Append(attribute);
                        }
                    }
                }

                // save output
                outDoc.Save(xmlFileStream);

                // return error attribute info
                errorAttrNum = errorAttr;
                // Overwrites the initial "0" and 0 with the stored failure position. errorObj and
                // errorAttr are only assigned when decoding fails, so otherwise they keep the
                // values they already held.
                errorObjRef = errorObj.ToString();
            }

            return stat;
        }

        /// <summary>
        /// Writes one object element for a record body. The body holds context tag 0 with either an
        /// object identifier (tag 1) or a class enumeration, then context tag 1 enclosing the
        /// attributes. Each attribute has an id in tag 0, an optional array index in tag 1, the
        /// value in tag 2 and an optional priority in tag 3. Any BACnetException while decoding an
        /// attribute is rethrown with the object instance and attribute id in its message.
        /// </summary>
        private void DecodeObjectAttributes(BACnetReader reader, BACNetClass bacNetClass, XmlWriter output)
        {
            // output element
            output.WriteStartElement("object");
            // The classid and classVersion attributes come from the class definition, not from the
            // record.
            output.WriteAttributeString("classid", bacNetClass.ClassId.ToString());
            output.WriteAttributeString("classVersion", bacNetClass.MajorVersion + "." + bacNetClass.MinorVersion);

            // object identifer
            reader.ReadOpenTag(0);
            // currentObjClass and currentObj are set before any attribute is read, so warnings and
            // error reports name this object.
            currentObjClass = bacNetClass.ClassId;
            if (reader.PeekAtTagNumber() == 1)
            {
                // Only the instance number is kept; the object type inside the identifier is not
                // written.
                currentObj = reader.ReadObjectIdentifierCS(1).InstanceNumber;
                output.WriteAttributeString("objectid", currentObj.ToString());
            }
            else
            {
                // Without an identifier, the enumeration in context tag 0 is consumed and
                // discarded. No objectid attribute is written, and errors report object 0.
                currentObj = null;
                reader.ReadEnum16CS(0);
            }

            reader.ReadCloseTag(0);

            // Set when a reference string is found, so the empty placeholder at the end is not
            // added.
            var doRef = false;

            // attributes
            reader.ReadOpenTag(1);
            // Loops until the closing context tag 1 is next. That tag is only peeked, not
            // consumed.
            while (!reader.PeekForCloseCS(1))
            {
                // Reset first, so an error while reading the id reports attribute 0 instead of the
                // previous attribute's id.
                currentAttrId = 0;
                try
                {
                    // read attribute id information
                    currentAttrId = reader.ReadEnum16CS(0);

                    // Check if it is a special case of a T-Stat not being part of a block.
                    if (currentAttrId == 0x7f0f)
                    {
                        // This is a tstat. Read the context open tag.
                        reader.ReadOpenTag(2);

                        // Read the string
                        var refVal = reader.ReadStringAP();

                        // Read the close tag
                        reader.ReadCloseTag(2);

                        // Add it to the list of ref values
                        refList.Add(refVal);

                        // This attribute bypasses the class definition. The string read from
                        // context tag 2 becomes the object's ref value and is also written as a
                        // property whose id is the decimal 32527 (0x7f0f).
                        doRef = true;
                        output.WriteStartElement("property");
                        output.WriteAttributeString("id", Convert.ToInt32(0x7f0f).ToString());
                        output.WriteStartElement("data");
                        output.WriteElementString("string", refVal);
                        output.WriteEndElement();
                        output.WriteEndElement();
                    }
                    else
                    {
                        // Looks up the attribute in this object's class. Attributes the class does
                        // not define are read past with ReadAnyCS on tag 2 and produce no property
                        // element.
                        BACNetProp bacProp = XmltoClass.GetClassProperty(bacNetClass.ClassId, currentAttrId, classTable);

                        if (bacProp == null)
                        {
                            reader.ReadAnyCS(2);
                        }
                        else
                        {
                            output.WriteStartElement("property");
                            output.WriteAttributeString("id", currentAttrId.ToString());

                            ushort elementIndex = 0;
                            var useElementIndex = false;
                            // An array index in context tag 1 comes before the value and is passed
                            // on to the special-case decoders.
                            if (reader.PeekAtTagNumberCS() == 1)
                            {
                                // The decoded unsigned value becomes the index; for example, 3 is
                                // written as arrayIndex="3".
                                elementIndex = Convert.ToUInt16(reader.ReadUnsignedCS(1));

                                // record element number
                                useElementIndex = true;
                                output.WriteAttributeString("arrayIndex", elementIndex.ToString());
                            }

                            // attribute value
                            // The content of the data element is built in a separate document first,
                            // because the priority that follows it in the stream is an attribute of
                            // property.
                            var dataDoc = new XmlDocument();
                            var dataOutput = dataDoc.CreateNavigator().AppendChild();
                            // The data element is created in the core namespace inside the scratch
                            // document; only its content is carried over.
                            dataOutput.WriteStartElement("data", "http://solretra.com/GarvevexIII/2002/3/Core");

                            // Special-case decoders get the first chance at the value. Only when
                            // one returns false does the generic DecodeProperty run, using the
                            // class's type for this attribute and context tag 2.
                            if (!DecodeSpecialAttribute(currentAttrId, bacProp.UniqueProperty, reader, dataOutput, 0x02, useElementIndex, elementIndex))
                            {
                                AttributeWarning.WarningType wType = DecodeProperty(reader, bacProp.UniqueProperty, bacProp.Type, dataOutput, 2, RecoveryMode);

                                if (wType != AttributeWarning.WarningType.None)
                                {
                                    // Warnings are recorded and decoding continues; only
                                    // exceptions stop the conversion.
                                    LogAttributeWarning(wType);
                                }
                            }

                            dataOutput.WriteEndElement();
                            // Closing the navigator writer commits the data element into dataDoc
                            // before its content is copied.
                            dataOutput.Close();

                            // attribute priority
                            if (reader.PeekAtTagNumberCS() == 3)
                            {
                                // The priority must be written now, while output is still on the
                                // property start tag and before any child content.
                                output.WriteAttributeString("priority", reader.ReadUnsignedCS(3).ToString());
                            }

                            output.WriteStartElement("data");
                            // Copies only the children of the buffered data element into a newly
                            // written data element in the main output.
                            dataDoc.DocumentElement.WriteContentTo(output);
                            output.WriteEndElement();

                            output.WriteEndElement();
                        }
                    }
                }
                catch (BACnetException)
                {
                    // A missing object identifier is reported as 0. The new exception replaces the
                    // original and carries only the object and attribute in its message.
                    errorObj = currentObj ?? 0;
                    errorAttr = currentAttrId;
                    throw new BACnetException ("Error converting object: " + errorObj + " attribute: " + errorAttr);
                }
            }


            // An object without a reference still takes its slot in refList, so ConvertToXml can
            // pair entries with objects by position.
            if (!doRef)
            {
                refList.Add("");
            }

            // close object element
            output.WriteEndElement();
        }

        /// <summary>
        /// Convenience overload that decodes with recovery mode off, so a Float property holding an
        /// integer throws.
        /// </summary>
        internal static AttributeWarning.WarningType DecodeProperty(BACnetReader reader, UniqueProperty property, BACNetType type, XmlWriter output, byte tag)
        {
            return DecodeProperty(reader, property, type, output, tag, false);
        }
        /// <summary>
        /// Reads one value of the given type and writes it as a typed XML element, recursing for
        /// Numeric, arrays, lists and structs. tag is the context tag number that may wrap this
        /// value; nested values use tag + 1. Returns the warnings raised, combined with bitwise OR
        /// across nested values.
        /// </summary>
        internal static AttributeWarning.WarningType DecodeProperty(BACnetReader reader, UniqueProperty property, BACNetType type, XmlWriter output, byte tag, bool recoveryMode)
        {
            var wType = AttributeWarning.WarningType.None;
            // Records whether a wrapping opening tag was consumed. The reference cases use it to
            // tell a bare null from a null followed by more fields.
            bool closed = false;

            //Some times items are inside of an open (such as ObjRef and AttrRef) and close immediately so the whole tag will be ommitted
            if (reader.PeekForOpenCS(tag))
            {
                reader.ReadOpenTag(tag);
                closed = true;
            }

            switch (type)
            {
                // The scalar cases follow one pattern. An application null becomes an empty
                // element with xsi:nil="1" in the XML Schema instance namespace; any other value
                // is read with the matching reader call and written as text.
                case BACNetType.String:

                    // attribute type
                    output.WriteStartElement("string");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadStringAP());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                // UShort, ULong and Byte all use ReadUnsignedAP and differ only in element name;
                // no range check is made for the narrower types.
                case BACNetType.UShort:

                    // attribute type
                    output.WriteStartElement("unsignedShort");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadUnsignedAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.ULong:

                    // attribute type
                    output.WriteStartElement("unsignedLong");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadUnsignedAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Byte:

                    // attribute type
                    output.WriteStartElement("unsignedByte");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadUnsignedAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                // Long and Short both use ReadSignedAP and differ only in element name.
                case BACNetType.Long:

                    // attribute type
                    output.WriteStartElement("long");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadSignedAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Short:

                    // attribute type
                    output.WriteStartElement("short");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadSignedAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Boolean:

                    // attribute type
                    output.WriteStartElement("boolean");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        // Booleans are written as 1 or 0.
                        output.WriteString(reader.ReadBooleanAP() ? "1" : "0");
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.BitString:

                    // attribute type
                    output.WriteStartElement("bits");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        // The set attribute carries the property definition's Data, or an empty
                        // string when no definition was passed, as happens inside a List.
                        if (property != null)
                        {
                            output.WriteAttributeString("set", property.Data);
                        }
                        else
                        {
                            output.WriteAttributeString("set", "");
                        }

                        output.WriteString(reader.ReadBitStringAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Enum:

                    // attribute type
                    output.WriteStartElement("enum");

                    // Unlike bits, enum writes its set attribute before checking for null, so a
                    // nil enum still carries set.
                    if (property != null)
                    {
                        output.WriteAttributeString("set", property.Data);
                    }
                    else
                    {
                        output.WriteAttributeString("set", "");
                    }

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        // For some reason some enumerations are stored as unisgned int in data and some as enumerated by BACnet, so handle both
                        if (reader.PeekAtTagNumber() == UtilityExtensions.APPLICATION_TAG_NUMBER_ENUMERATED)
                        {
                            output.WriteString(reader.ReadEnumAP().ToString());
                        }
                        else
                        {
                            output.WriteString(reader.ReadUnsignedAP().ToString());
                        }
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                // The stored application tag number is cast to BACNetType to pick the concrete
                // case, which relies on those enum values matching the tag numbers. 0xff is passed
                // as the tag so the recursive call does not consume this call's wrapping tags; the
                // end of this call handles them.
                case BACNetType.Numeric:
                    // numeric attribute types have variable formats
                    var newTag = (BACNetType)reader.PeekAtTagNumber();

                    wType = DecodeProperty(reader, property, newTag, output, 0xff, recoveryMode);
                    break;

                case BACNetType.Float:

                    // attribute type
                    output.WriteStartElement("float");

                    // Uses the same tag-number-to-BACNetType cast as Numeric. Any tag other than
                    // null or Float is either tolerated in recovery mode or thrown.
                    var valueTag = (BACNetType)reader.PeekAtTagNumber();

                    if ((int)valueTag == UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    // make sure the reader is set to the right place
                    else if (valueTag == BACNetType.Float)            // Float Tag
                    {
                        var outputFloat=reader.ReadRealAP().AsNormalizedXmlFloat();

                        // G9 gives enough digits to round-trip any float.
                        output.WriteString(outputFloat.ToString("G9"));
                    }
                    else
                    {
                        // Recovery accepts only the integer tags listed below and flags
                        // AutoConvertType; any other tag still throws.
                        if (recoveryMode == true)
                        {
                            wType = AttributeWarning.WarningType.AutoConvertType;
                            switch (valueTag)
                            {
                                // just write out the value,auto conversion will take care of converting unsigned to float
                                case BACNetType.ULong:
                                case BACNetType.UShort:
                                    output.WriteString(reader.ReadUnsignedAP().ToString());
                                    break;
                                case BACNetType.Long:
                                case BACNetType.Byte:
                                case BACNetType.Short:
                                    output.WriteString(reader.ReadSignedAP().ToString());
                                    break;
                                default:
                                    throw new BACnetException($"Expected a BACnet type of {nameof(BACNetType.Float)} and could not auto-convert the type {valueTag} to it");
                            }
                        }
                        else
                            throw new BACnetException($"Expected a BACnet type of {nameof(BACNetType.Float)} but encountered the type {valueTag}");
                    }

                    output.WriteEndElement();
                    break;

                case BACNetType.Double:

                    // attribute type
                    output.WriteStartElement("double");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        double outVal = reader.ReadDoubleAP().AsNormalizedXmlDouble();

                        // G17 gives enough digits to round-trip any double.
                        output.WriteString(outVal.ToString("G17"));
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.OctetString:

                    // attribute type
                    output.WriteStartElement("hexBinary");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadOctetStringAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Date:

                    // attribute type
                    output.WriteStartElement("date");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadDateAP().ToString("yyyy"));
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Time:

                    // attribute type
                    output.WriteStartElement("time");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        output.WriteString(reader.ReadTimeAP().ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.BACoid:

                    // attribute type
                    output.WriteStartElement("BACoid");

                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {

                        // The BACoid element carries the object type in its id attribute and the
                        // instance number as text.
                        var bacnetOid = reader.ReadObjectIdentifierAP();

                        output.WriteAttributeString("id", bacnetOid.ObjectType.ToString());
                        output.WriteString(bacnetOid.InstanceNumber.ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Oid:

                    // attribute type
                    output.WriteStartElement("oid");
                    if (reader.PeekAtTagNumber() != UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        // oid values are read as plain unsigned integers.
                        output.WriteString((reader.ReadUnsignedAP()).ToString());
                    }
                    else
                    {
                        reader.ReadNullAP();
                        output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Array:

                    // attribute type
                    output.WriteStartElement("array");

                    // Elements are decoded until the closing tag of this level. Each one uses the
                    // property's InnerType and its first child definition, if any, one tag level
                    // deeper. property must not be null here.
                    while (!reader.PeekForCloseCS(tag))
                    {
                        wType |= DecodeProperty(reader, property.Properties.Count > 0 ? property.Properties[0] : null, property.InnerType, output, Convert.ToByte(tag + 1), recoveryMode);
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.ListOf:

                    // attribute type
                    output.WriteStartElement("listof");

                    // Same as Array, but written as listof.
                    while (!reader.PeekForCloseCS(tag))
                    {
                        wType |= DecodeProperty(reader, property.Properties.Count > 0 ? property.Properties[0] : null, property.InnerType, output, Convert.ToByte(tag + 1), recoveryMode);
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.Struct:

                    // attribute type
                    output.WriteStartElement("struct");

                    // Members are decoded in definition order, each inside a structElement one tag
                    // level deeper. If the closing tag arrives first, the remaining members are
                    // omitted.
                    foreach (UniqueProperty uprop in property.Properties)
                    {
                        if (reader.PeekForCloseCS(tag))
                        {
                            break;
                        }

                        output.WriteStartElement("structElement");
                        wType |= DecodeProperty(reader, uprop, uprop.Type, output, Convert.ToByte(tag + 1), recoveryMode);
                        output.WriteEndElement();
                    }
                    output.WriteEndElement();
                    break;

                case BACNetType.List:

                    // attribute type
                    output.WriteStartElement("list");

                    // A List has no definition. Each element is either a nested list, when an
                    // opening tag one level deeper follows, or a value whose type comes from its
                    // own application tag.
                    while (!reader.PeekForCloseCS(tag))
                    {
                        output.WriteStartElement("listElement");
                        if (reader.PeekForOpenCS((byte)(tag+1)))
                        {
                            wType |= DecodeProperty(reader, null, BACNetType.List, output, (byte)(tag + 1), recoveryMode);
                        }
                        else
                        {
                            wType |= DecodeProperty(reader, null, (BACNetType)reader.PeekAtTagNumber(), output, (byte)(tag + 1), recoveryMode);
                        }
                        output.WriteEndElement();
                    }
                    output.WriteEndElement();

                    break;

                // Reads, in order: a reference string or null; a device reference given as an
                // empty context pair or a null; an object reference null; then optionally a
                // BACoid, an address and a device BACoid, stopping early at any close tag. Only
                // the string becomes element text; the rest become attributes.
                case BACNetType.ObjReference:

                    // attribute type
                    output.WriteStartElement("objref");
                    var str = "";

                    if (reader.PeekAtTagNumber() == UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        reader.ReadNullAP();

                        //If no reference string is set and the next value is not a close tag, xsi:nil will be used
                        if (!closed || reader.PeekForClose())
                        {
                            output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                            output.WriteEndElement();
                            break;
                        }
                    }
                    else
                    {
                        str = reader.ReadStringAP();
                    }

                    // device object reference
                    if (reader.PeekForOpenCS(Convert.ToByte(tag + 1)))
                    {
                        reader.ReadOpenTag(Convert.ToByte(tag + 1));
                        reader.ReadCloseTag(Convert.ToByte(tag + 1));
                    }
                    else
                    {
                        reader.ReadNullAP();
                    }

                    // object reference
                    if (!reader.PeekForClose())
                    {
                        reader.ReadNullAP();
                    }

                    // bacoid
                    if (!reader.PeekForClose())
                    {
                        var bacnetOid = reader.ReadObjectIdentifierAP();
                        output.WriteAttributeString("BACoid", bacnetOid.ObjectType + ":" + bacnetOid.InstanceNumber);

                        //Address
                        if (!reader.PeekForClose())
                        {
                            // An address is either two nulls or a length followed by an octet
                            // string. Its text gets a colon after len * 2 characters: for example,
                            // len 2 and text 0A0B0C0D becomes 0A0B:0C0D.
                            if (reader.PeekAtTagNumber() == UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                            {
                                reader.ReadNullAP();
                                reader.ReadNullAP();
                            }
                            else
                            {
                                var len = reader.ReadUnsignedAP();
                                var address = reader.ReadOctetStringAP().ToString();
                                address = address.Insert((int)len * 2, ":");
                                output.WriteAttributeString("address", address);
                            }
                        }

                        //Device BACoid
                        if (!reader.PeekForClose())
                        {
                            var deviceOid = reader.ReadObjectIdentifierAP();
                            output.WriteAttributeString("devBACoid", deviceOid.ObjectType + ":" + deviceOid.InstanceNumber);
                        }

                    }

                    // The text is written after all attributes, because XmlWriter accepts no
                    // attributes once content has started.
                    if (!str.Equals(""))
                        output.WriteString(str);

                    output.WriteEndElement();

                    break;

                // Same layout as ObjReference, except the object reference slot holds an attribute
                // id, written as id. The BACoid, address and device BACoid are read only when that
                // id is present.
                case BACNetType.AttrReference:

                    // attribute type
                    output.WriteStartElement("attrref");
                    var attrReferenceString = "";

                    if (reader.PeekAtTagNumber() == UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                    {
                        reader.ReadNullAP();

                        //If no reference string is set and the next value is not a close tag, xsi:nil will be used
                        if (!closed || reader.PeekForClose())
                        {
                            output.WriteAttributeString("xsi", "nil", nameSpace, "1");
                            output.WriteEndElement();
                            break;
                        }
                    }
                    else
                    {
                        attrReferenceString = reader.ReadStringAP();
                    }

                    // device object reference
                    if (reader.PeekForOpenCS(Convert.ToByte(tag + 1)))
                    {
                        reader.ReadOpenTag(Convert.ToByte(tag + 1));
                        reader.ReadCloseTag(Convert.ToByte(tag + 1));
                    }
                    else
                    {
                        reader.ReadNullAP();
                    }

                    // object reference
                    if (!reader.PeekForClose())
                    {
                        output.WriteAttributeString("id", reader.ReadEnum16AP().ToString());

                        // bacoid
                        if (!reader.PeekForClose())
                        {
                            var bacnetOid = reader.ReadObjectIdentifierAP();
                            output.WriteAttributeString("BACoid", bacnetOid.ObjectType + ":" + bacnetOid.InstanceNumber);

                            //Address
                            if (!reader.PeekForClose())
                            {
                                if (reader.PeekAtTagNumber() == UtilityExtensions.APPLICATION_TAG_NUMBER_NULL)
                                {
                                    reader.ReadNullAP();
                                    reader.ReadNullAP();
                                }
                                else
                                {
                                    var len = reader.ReadUnsignedAP();
                                    var address = reader.ReadOctetStringAP().ToString();
                                    address = address.Insert((int)len * 2, ":");
                                    output.WriteAttributeString("address", address);
                                }
                            }

                            //Device BACoid
                            if (!reader.PeekForClose())
                            {
                                var deviceOid = reader.ReadObjectIdentifierAP();
                                output.WriteAttributeString("devBACoid", deviceOid.ObjectType + ":" + deviceOid.InstanceNumber);
                            }

                        }
                    }

                    if (!attrReferenceString.Equals(""))
                        output.WriteString(attrReferenceString);

                    output.WriteEndElement();

                    break;

                // Reached for types not handled above, including unrecognised tag numbers cast in
                // Numeric or List. The value must be an application null, which is consumed, and
                // an empty none or numeric element is written.
                default:
                    reader.ReadNullAP();
                    output.WriteElementString(property == null || property.Type == 0 ? "none" : "numeric", "");

                    break;
            }

            // peek for close tag if opened
            if (reader.PeekForCloseCS(tag))
            {
                // Consumes a closing tag at this level whether or not this call consumed the
                // opening one.
                reader.ReadCloseTag(tag);
            }

            return wType;
        }

        /// <summary>
        /// Takes the object and attribute from the shared current fields, so it must be called
        /// while those still describe the value just decoded.
        /// </summary>
        private void LogAttributeWarning(AttributeWarning.WarningType type)
        {
            Warnings.Add(new AttributeWarning { Attribute = currentAttrId, ObjectClass = currentObjClass, ObjectInstance = currentObj, Type = type });
        }

        /// <summary>
        /// Routes attributes with their own encodings to dedicated decoders by casting the
        /// attribute number to ClassAttr. Returns true only when a decoder handled the value; false
        /// tells the caller to fall back to DecodeProperty.
        /// </summary>
        internal bool DecodeSpecialAttribute(ushort attrNumber, UniqueProperty property, BACnetReader reader, XmlWriter output, byte tag, bool useElementIndex, ushort elementIndex)
        {
            bool decoded;
            switch ((ClassAttr)attrNumber)
            {
                case ClassAttr.BacScale:
                    decoded = BACNetDecoderSpecialCase.BACGetScale(reader, output, tag);
                    break;
                case ClassAttr.BacAccumPrescale:
                    decoded = BACNetDecoderSpecialCase.BACGetPreScale(reader, output, tag);
                    break;
                case ClassAttr.BacAccumValue:
                    decoded = BACNetDecoderSpecialCase.BACGetAccumulatorRecord(reader, output, tag, property);
                    break;
                case ClassAttr.BacAction:
                    decoded = BACNetDecoderSpecialCase.BACGetAction(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacSetpointLevel:
                case ClassAttr.BacBasePointLevel:
                case ClassAttr.BacLimitSetpoint:
                    decoded = BACNetDecoderSpecialCase.BACGetShedLevel(reader, output, tag);
                    break;
                case ClassAttr.BacIpList:
                case ClassAttr.BacOpList:
                    decoded = BACNetDecoderSpecialCase.BACGetMemberList(reader, output, tag, useElementIndex, elementIndex);
                    break;
                case ClassAttr.BacWeeklySchedule:
                    decoded = BACNetDecoderSpecialCase.BACGetWeeklySchedule(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacExceptSchedule:
                    decoded = BACNetDecoderSpecialCase.BACGetExceptionSchedule(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacLogDeviceProp:
                    decoded = BACNetDecoderSpecialCase.BACGetListOfPropRefs(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacDateList:
                    decoded = BACNetDecoderSpecialCase.BACGetDateList(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacEventParam:
                    decoded = BACNetDecoderSpecialCase.BACGetEventParameters(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacGrpList:
                    decoded = BACNetDecoderSpecialCase.BACGetListOfGroupMembrs(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacEvenstTimestamp:
                    decoded = BACNetDecoderSpecialCase.BACGetEventTimeStamps(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacDestination:
                    decoded = BACNetDecoderSpecialCase.BACGetDestinationList(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacNotPnList:
                case ClassAttr.BacListpNotPns:
                case ClassAttr.BacMtfListp:
                    decoded = BACNetDecoderSpecialCase.BACGetRecipientList(reader, output, tag, useElementIndex, elementIndex);
                    break;
                case ClassAttr.BacTimeOfRestart:
                    decoded = BACNetDecoderSpecialCase.BACGetTimeOfLastRestart(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacLastRestoreTime:
                    decoded = BACNetDecoderSpecialCase.BACGetLastRestoreTime(reader, output, tag);
                    break;
                case ClassAttr.BacActiveCovSub:
                    decoded = BACNetDecoderSpecialCase.BACGetActiveCOVSubscriptionList(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacSetpointRef:
                case ClassAttr.BacVThreshold:
                case ClassAttr.BacInRefs:
                case ClassAttr.BacInRef2:
                case ClassAttr.BacpInRef:
                    decoded = BACNetDecoderSpecialCase.BACGetInputReference(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacDevAddrBinding:
                case ClassAttr.BacLScale:
                case ClassAttr.BacPScale:
                    decoded = BACNetDecoderSpecialCase.BACGetObjectPropertyReference(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacLinks:
                    decoded = BACNetDecoderSpecialCase.BACGetListOfObjectPropertyReference(reader, output, tag, useElementIndex, elementIndex, property);
                    break;
                case ClassAttr.BacEnergyConsWh:
                case ClassAttr.BacWhConsumed:
                    decoded = BACNetDecoderSpecialCase.BACGetIEIEJConsumedWH(reader, output, tag, useElementIndex, elementIndex);
                    break;
                // Listed explicitly, but still decoded by the generic path.
                case ClassAttr.BacSsweepDiv:
                    decoded = false;  // do regular processing
                    break;
                default:
                    decoded = false;
                    break;
            }

            return decoded;
        }

        /// <summary>
        /// Reads the whole stream into a buffer sized from stream.Length, so the stream must report
        /// its length. Any failure, including an unsupported Length, is rethrown as
        /// BACnetException, which ConvertToXml turns into BadResponse.
        /// </summary>
        private byte[] ReadMoiFile(Stream stream)
        {
            byte[] tempIBuf;
            try
            {
                tempIBuf = new byte[stream.Length];
                int total = (int)stream.Length;

                int offset = 0;
                while (total > 0)
                {
                    int count = stream.Read(tempIBuf, offset, total);
                    // Read returning 0 means the stream ended early. The loop stops, and the
                    // unread tail of the buffer stays zero.
                    if (count == 0)
                    {
                        break;
                    }
                    offset += count;
                    total -= count;
                }
            }
            catch (Exception e)
            {
                // Only the message of the original exception is kept.
                throw new BACnetException("Unable to read moi file. Exception: " + e.Message);
            }

            return tempIBuf;
        }

        /// <summary>
        /// Converts a BACnet date and time to whole seconds since 1970-01-01 00:00 UTC; for
        /// example, a value converting to 1970-01-02 00:00 UTC gives 86400. ToUniversalTime treats
        /// a value of unspecified kind as local time, so the result then depends on the machine's
        /// time zone.
        /// </summary>
        internal static uint DateTime2Timestamp(BACnetDate date, BACnetTime time)
        {
            DateTime dotNetDate;
            DateTime unixTimePoint = new DateTime(1970, 1, 1, 0, 0, 0, 0);

            BACnetDateTime.TryConvertToDateTime(date, time, out dotNetDate);
            // Math.Floor drops fractional seconds before the uint cast; for example, 86400.7
            // becomes 86400.
            return (uint)Math.Floor((dotNetDate.ToUniversalTime() - unixTimePoint).TotalSeconds);
        }

        private readonly byte moiMinorVersionByte = 0x01;         // offset to moi_file_version of .moi file
        private readonly byte minorVersionByte = 0x09;            // offset to d_file_version of .moi file
        private readonly byte majorVersionByte = 0x08;            // offset to d_file_vers_ hi of .moi file
        private readonly byte deviceClassByte = 0x06;             // offset to device_class of .moi file
        private readonly byte numOfObjectsByte = 0x0A;            // offset to number_objects of .moi file
        private readonly byte deviceNameByte = 0x0C;              // offset to name of device in .moi file
        /// <summary>
        /// Filled by DecodeObjectAttributes with one entry per object, then read back by position
        /// in ConvertToXml.
        /// </summary>
        private readonly List<string> refList = new List<string>();   // List of reference ids for TMX
        /// <summary>
        /// Fragment conformance and no XML declaration suit writing into a node of outDoc rather
        /// than a standalone file. Indent affects only whitespace.
        /// </summary>
        private readonly XmlWriterSettings wSettings = new XmlWriterSettings { Indent = true, ConformanceLevel = ConformanceLevel.Fragment, OmitXmlDeclaration = true };
        /// <summary>
        /// The XML Schema instance namespace, bound to the xsi prefix for the nil attributes.
        /// </summary>
        private static string nameSpace = @"http://www.w3.org/2001/XMLSchema-instance";
    }
}
