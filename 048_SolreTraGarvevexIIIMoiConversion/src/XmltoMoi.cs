/*
 * Turns an XML document of objects into a binary MOI stream. ConvertFile reads the class and class
 * version of the root's first child and writes a 14-byte file header. It then walks every child of
 * the root, storing each in deviceNode and deviceClass before WriteMoiFile encodes it.
 * WriteMoiFile builds the object's BACnet encoding in a BACnetWriter, where EncodeObjectAttributes
 * encodes each property through EncodeSpecialAttribute or the recursive EncodeAttibuteData. It
 * then writes a length-prefixed object header, an optional reference and the encoded bytes.
 * Encoding failures are recorded in errorAttrNumber and errorObjRef, which ConvertFile returns
 * through its out parameters.
 */
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;
using System;
using System.IO;
using System.Text;
using System.Xml;

namespace SolreTra.GarvevexIII.MoiConversions
{
    internal class XmltoMoi
    {
        /// <summary>
        /// The object node being encoded. ConvertFile sets it for each child, and
        /// EncodeObjectAttributes reads arrayIndex and priority from it rather than from each
        /// property node.
        /// </summary>
        private XmlNode deviceNode;
        /// <summary>
        /// The caller must load this before ConvertFile, which starts from DocumentElement. A null
        /// XmlResolver stops external resources from being resolved during loading.
        /// </summary>
        internal XmlDocument doc = new XmlDocument { XmlResolver = null };

        /// <summary>
        /// Format version written in the first two header bytes, separate from the per-class
        /// version held in majorVersion and minorVersion.
        /// </summary>
        private const byte MoiMajorVersion = 2;
        private const byte MoiMinorVersion = 0;
        private byte minorVersion;
        private byte majorVersion;
        /// <summary>
        /// Class of the current object. The header uses the first child's value, or 0 for Change,
        /// and each loop pass then overwrites it from that child's classid.
        /// </summary>
        private ushort deviceClass;
        private string version;
        /// <summary>
        /// Set only when attribute encoding fails and never cleared, so after one failure, later
        /// objects still report it through ConvertFile's out parameters.
        /// </summary>
        private ushort errorAttrNumber;
        private string errorObjRef;
        /// <summary>
        /// Converts the file.
        /// </summary>
        /// <param name="moiStream">The <see cref="Stream"/> which to write the converted data to.</param>
        /// <param name="type">The MOI conversion type, Create, Change or Delete</param>
        /// <returns></returns>
        internal Status ConvertFile(Stream moiStream, MoiConversionType type, out string errorObj, out ushort errorAttr)
        {
            // Stays None unless an object fails with a BACnetException; any other exception
            // returns InvalidData at once.
            Status ret = Status.None;
            // When the root has no children, nothing is written, not even the header, and the
            // result is None with error outputs of 0 and null.
            deviceNode = doc.DocumentElement.FirstChild;
            // Retrieve device class type if the ID attribute exists.
            if (deviceNode != null )
            {
                // A missing classid counts as 0. Convert.ToUInt16 throws for values outside
                // 0..65535, and because this runs before the try, such an error reaches the
                // caller.
                deviceClass = Convert.ToUInt16((deviceNode.Attributes["classid"] != null) ? deviceNode.Attributes["classid"].Value : "0");
                // Change headers always carry class 0, though each object still writes its own
                // classid in its record.
                if (type == MoiConversionType.Change)
                    deviceClass = 0;
                // A missing classVersion counts as 1.0. The split keeps at most two parts, so
                // "3.12" gives major 3 and minor 12, and each part must fit in a byte.
                version = (deviceNode.Attributes["classVersion"] != null) ? deviceNode.Attributes["classVersion"].Value : "1.0";
                char[] c = new char[] { '.' };
                string[] ver = version.Split(c, 2);
                majorVersion = Convert.ToByte(ver[0]);
                minorVersion = Convert.ToByte(ver[1]);

                // The header is written once, before any object, using the first child's class and
                // version.
                WriteMoiHeader(moiStream);

                // The first child is visited again here, so it is encoded like every other child.
                foreach (XmlNode node in doc.DocumentElement.ChildNodes)
                {
                    try
                    {
                        deviceNode = node;
                        // Unlike the header, the per-object class is not forced to 0 for Change.
                        deviceClass = Convert.ToUInt16((deviceNode.Attributes["classid"] != null) ? deviceNode.Attributes["classid"].Value : "0");

                        // WriteMoiFile writes to the stream only after the object is fully
                        // encoded, so an object that fails during attribute encoding adds nothing
                        // to moiStream.
                        WriteMoiFile(moiStream, type);
                    }
                    catch (BACnetException)
                    {
                        // EncodeObjectAttributes rethrows every error as a BACnetException, so
                        // attribute failures land here: InvalidData is recorded and the loop goes
                        // on with the next object.
                        errorAttr = errorAttrNumber;
                        errorObj = errorObjRef;
                        ret = Status.InvalidData;
                    }
                    catch (Exception)
                    {
                        // Any other exception, such as an objectid that does not parse, stops the
                        // conversion and leaves the stream holding only the objects written so
                        // far.
                        errorAttr = errorAttrNumber;
                        errorObj = errorObjRef;
                        return Status.InvalidData;
                    }
                }
            }

            // errorAttr and errorObj report the last recorded failure, or 0 and null when none
            // happened.
            errorAttr = errorAttrNumber;
            errorObj = errorObjRef;
            return ret;
        }

        /// <summary>
        /// Writes the fixed 14-byte file header; its two-byte fields are little-endian.
        /// </summary>
        private void WriteMoiHeader(Stream f)
        {
            byte[] buffer = new byte[14];
            buffer[0] = MoiMajorVersion;  // MOI version
            buffer[1] = MoiMinorVersion;  // MOI version
            buffer[2] = (byte)'M';	    // Ascii 'MOI'
            buffer[3] = (byte)'O';	
            buffer[4] = (byte)'I';	
            buffer[5] = 0;                // bit 0 = (1)Start vendor enumeration, bits 1-7 = 0 (reserved)
            // Device class as low byte then high byte: class 300 gives 44 and 1.
            buffer[6] = (byte)(deviceClass);
            buffer[7] = (byte)(deviceClass / 256);
            buffer[8] = majorVersion;      // Major Version
            buffer[9] = minorVersion;      // Minor Version
            // The object count is the number of child nodes of the root, stored in 16 bits. A
            // count above 65535, such as 70000, is written as 0 and 0.
            if (doc.DocumentElement.ChildNodes.Count <= ushort.MaxValue)
            {
                buffer[10] = (byte)(doc.DocumentElement.ChildNodes.Count);
                buffer[11] = (byte)(doc.DocumentElement.ChildNodes.Count / 256);
            }
            else
            {
                buffer[10] = 0;
                buffer[11] = 0;
            }
            // The last two header bytes are always zero.
            buffer[12] = 0;
            buffer[13] = 0;
            f.Write(buffer, 0, buffer.Length);						 
        }

        /// <summary>
        /// Encodes the current deviceNode as one object record: a header with total length and
        /// class, an optional reference, then the BACnet bytes.
        /// </summary>
        private void WriteMoiFile(Stream f, MoiConversionType type)
        {
            byte[] buffer = new byte[100000];
            BACnetWriter writer = new BACnetWriter(100000);
            // Context tag 0 identifies the object. When objectid is present it holds an object
            // identifier of (deviceClass, objectid) under tag 1; otherwise it holds just the class
            // as an enum.
            writer.WriteOpenCS(0);
            XmlAttribute deviceIdAttr = deviceNode.Attributes["objectid"];
            if (deviceIdAttr != null && deviceIdAttr.Value != "")
            {
                ObjectIdentifier objectId = new ObjectIdentifier((uint)deviceClass,
                        Convert.ToUInt32(deviceNode.Attributes["objectid"].Value));
                writer.WriteObjectIdentifierCS(objectId,1);
            }
            else
                writer.WriteEnumCS(deviceClass, 0);

            writer.WriteCloseCS(0);
            // Context tag 1 encloses all properties, and each property value sits under tag 2.
            writer.WriteOpenCS(1);
            EncodeObjectAttributes(deviceNode, writer, 2, type);
            writer.WriteCloseCS(1);
            buffer = writer.ToArray();
            byte[] reference = null;
            // Only Change and Delete carry a reference. It is stored as UTF-16 little-endian
            // bytes, two per code unit.
            if (type == MoiConversionType.Change || type == MoiConversionType.Delete)
            {
                if (deviceNode.Attributes["ref"] != null) // set the MOI for the change
                    reference = System.Text.Encoding.Unicode.GetBytes(deviceNode.Attributes["ref"].Value);
            }

            // The encoded byte count comes from the writer's position, not from the array's
            // length.
            int length = (int)writer.BaseStream.Position;
            // The short 6-byte header is used for payloads under 65536 bytes, except for AppObject
            // objects, which always take the long form.
            if (length < 65536 && deviceClass != (ushort)ClassType.AppObject)
            {
                // The length counts the header itself, the 2-byte reference count and the
                // reference bytes when present, plus the payload. For example, 40 payload bytes
                // with reference "AI1" (6 bytes) give 40 + 6 + 2 + 6 = 54.
                int objectLength = length + 6;
                if (reference != null)
                    objectLength += reference.Length + 2;
                byte[] oheader = new byte[6];
                oheader[0] = (byte)(objectLength);                     // Length 16 bit.
                oheader[1] = (byte)(objectLength / 256);
                oheader[2] = (byte)(deviceClass);
                oheader[3] = (byte)(deviceClass / 256);
                // Both header forms end with the constant bytes 2 and 0.
                oheader[4] = 2;
                oheader[5] = 0;
                f.Write(oheader, 0, 6);
            }
            else  // Object Length Exceeds 16 Bit Length. 
            {
                // In the long form, the 16-bit length field is zero and a 32-bit length follows,
                // taken from BitConverter in the machine's byte order. A 70000-byte payload
                // without a reference gives 70010.
                int objectLength = length + 10;
                if (reference != null)
                    objectLength += reference.Length + 2;
                byte[] oheader = new byte[10];
                oheader[0] = 0x00;                     // Length 16 bit.
                oheader[1] = 0x00;
                Buffer.BlockCopy(BitConverter.GetBytes((uint)objectLength), 0, oheader, 2, 4);
                oheader[6] = (byte)(deviceClass);
                oheader[7] = (byte)(deviceClass / 256);
                oheader[8] = 2;
                oheader[9] = 0;
                f.Write(oheader, 0, 10);
            }
            if (reference != null)
            {
                byte[] reflength = new byte[2];
                // The count is in UTF-16 code units, low byte then high. For example, 6 bytes give
                // 3 and 0, because dividing the byte count by 512 equals dividing the code-unit
                // count by 256.
                reflength[0] = (byte)(reference.Length / 2);            // Reference Count 16 Bit.
                reflength[1] = (byte)(reference.Length / 512);
                f.Write(reflength, 0, 2);
                f.Write(reference, 0, reference.Length);
            }
            // Only the first length bytes of the writer's array are written.
            f.Write(buffer, 0, length);
        }

        /// <summary>
        /// Encodes the object's name and its property children. Any failure in the loop is rethrown
        /// as a BACnetException after the attribute number and the object's ref are recorded.
        /// </summary>
        private void EncodeObjectAttributes(XmlNode obj, BACnetWriter writer, byte tag, MoiConversionType type)
        {
            // On Create, the object's ref attribute becomes its NAME property, except for
            // AppObject classes.
            if (obj.Attributes["ref"] != null)  // Add a MOI ref attribute to instance.
            {
                // when creating a MOI
                if (type == MoiConversionType.Create && deviceClass != (ushort)ClassType.AppObject)
                {
                    writer.WriteEnumCS(ClassAttr.NAME, 0);
                    writer.WriteOpenCS(tag);
                    writer.WriteStringAP(obj.Attributes["ref"].Value);
                    writer.WriteCloseCS(tag);
                }
            }
            // Holds the last id parsed. If a child's id fails to parse, the error names the
            // previous child's id, or 0 when the first child fails; ids "85" then "x" report 85.
            ushort attrNumber = 0;
            try
            {
                foreach (XmlNode node in obj)
                {
                    // Every child, whether a property or not, needs a numeric id attribute, or
                    // parsing throws.
                    attrNumber = ushort.Parse(node.Attributes["id"].Value);
                    // Ignore a reference attribute in MOI if it exists.
                    if (attrNumber == (ushort)ClassAttr.NAME && type == MoiConversionType.Create)
                    {
                        // On Create, any explicit NAME child is dropped, even when no ref
                        // attribute supplied a name.
                        continue;
                    }

                    // Children with other element names are skipped once their id has been read.
                    if (node.Name.Equals("property"))
                    {
                        // Each property follows the BACnet property-value layout: identifier under
                        // tag 0, optional array index under tag 1, value under the tag passed in,
                        // and optional priority under tag 3.
                        writer.WriteEnumCS(attrNumber, 0);
                        // The index is read from the object node, so the same index applies to
                        // every property of that object.
                        XmlAttribute arrIndexNode = deviceNode.Attributes["arrayIndex"];
                        bool elementIdx = false;
                        ushort elementIndex = 0;
                        if (arrIndexNode != null && arrIndexNode.Value != "")
                        {
                            writer.WriteUnsignedCS(Convert.ToUInt32(arrIndexNode.Value), 1);
                            elementIndex = Convert.ToUInt16(arrIndexNode.Value);
                            elementIdx = true;
                        }
                        // The value is the property's grandchild: the first child of its first
                        // child.
                        XmlNode dataNode = node.FirstChild.FirstChild;
                        // Special encoders take precedence. When one returns false, the generic
                        // encoder wraps the value in an open/close pair of the given tag.
                        if (!EncodeSpecialAttribute(attrNumber, dataNode, writer, tag, elementIdx, elementIndex))
                        {
                            EncodeAttibuteData(dataNode, writer, tag, true);
                        }

                        XmlAttribute priorityNode = deviceNode.Attributes["priority"];
                        // Send command priority for writing overridable properties if it exists
                        if (priorityNode != null && priorityNode.Value != "")
                        {
                            writer.WriteUnsignedCS(Convert.ToUInt32(priorityNode.Value), 3);
                        }

                    }

                }
            }
            catch (BACnetException)
            {
                // The caught exception is replaced, so callers see only this message and the
                // recorded fields.
                this.errorAttrNumber = attrNumber;
                this.errorObjRef = obj.Attributes["ref"].Value;
                // Add info to exception to be throw. 
                throw new BACnetException("Exception converting object: " + errorObjRef +
                            " attribute: " + attrNumber);
            }
            catch (Exception)
            {
                this.errorAttrNumber = attrNumber;
                this.errorObjRef = obj.Attributes["ref"].Value;
                // Add info to exception to be throw. 
                throw new BACnetException("Exception converting object: " + errorObjRef +
                            " attribute: " + attrNumber);
            }
        }


        /// <summary>
        /// Sends attributes that have their own structured encoding to BACNetEncoderSpecialCase,
        /// passing the array index only to builders that take it. Unlisted attributes return false,
        /// as does any builder that reports failure, and the caller then falls back to generic
        /// encoding.
        /// </summary>
        private bool EncodeSpecialAttribute(ushort attrNumber, XmlNode dataNode,
                    BACnetWriter writer, byte tag, bool useElementIndex, ushort elementIndex)
        {
            bool success = true;
            switch (attrNumber)
            {
                case (int)ClassAttr.SCALE:
                    success = BACNetEncoderSpecialCase.BACBuildScale(writer, dataNode, tag);
                    break;
                case (int)ClassAttr.PRESCALE:
                    success = BACNetEncoderSpecialCase.BACBuildPreScale(writer, dataNode, tag);
                    break;
                case (int)ClassAttr.ACCUMULATOR_RECORD:
                    success = BACNetEncoderSpecialCase.BACBuildAccumulatorRecord(writer, dataNode, tag);
                    break;
                case (int)ClassAttr.ACTION:
                    success = BACNetEncoderSpecialCase.BACBuildAction(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.SHED_LEVELS:
                // All three shed-level attributes share one builder.
                case (int)ClassAttr.EXPECTED_SHED_LEVEL:
                case (int)ClassAttr.ACTUAL_SHED_LEVEL:
                    success = BACNetEncoderSpecialCase.BACBuildShedLevel(writer, dataNode, tag);
                    break;
                case (int)ClassAttr.MEMBER_OF:
                case (int)ClassAttr.MEMBERS:
                    success = BACNetEncoderSpecialCase.BACBuildMemberList(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.WEEKLY_SCHEDULE:
                    success = BACNetEncoderSpecialCase.BACBuildWeeklySchedule(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.EXCEPTION_SCHEDULE:
                    success = BACNetEncoderSpecialCase.BACBuildExceptionSchedule(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.PROPERTY_LIST:
                    success = BACNetEncoderSpecialCase.BACBuildListOfPropRefs(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.DATE_LIST:
                    success = BACNetEncoderSpecialCase.BACBuildDateList(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.EVENT_PARAMETERS:
                    success = BACNetEncoderSpecialCase.BACBuildEventParameters(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.MANIPULATED_VARIABLE_REFERENCE:
                // These reference attributes and the three constant-units attributes all go
                // through the input-reference builder.
                case (int)ClassAttr.CONTROLLED_VARIABLE_REFERENCE:
                case (int)ClassAttr.OBJECT_PROPERTY_REFERENCE:
                case (int)ClassAttr.SETPOINT_REFERENCE:
                case (int)ClassAttr.DERIVATIVE_CONSTANT_UNITS:
                case (int)ClassAttr.INTEGRAL_CONSTANT_UNITS:
                case (int)ClassAttr.PROPORTIONAL_CONSTANT_UNITS:
                    success = BACNetEncoderSpecialCase.BACBuildInputReference(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.INPUT_REFERENCES:
                    success = BACNetEncoderSpecialCase.BACBuildListOfInputReference(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.LIST_OF_GROUP_MEMBERS:
                    success = BACNetEncoderSpecialCase.BACBuildListOfGroupMembrs(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.DESTINATION:
                    success = BACNetEncoderSpecialCase.BACBuildDestinationList(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.EVENT_TIME_STAMPS:
                    success = BACNetEncoderSpecialCase.BACBuildEventTimeStamps(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.NOTIFICATION_RECIPIENT_LIST:
                case (int)ClassAttr.SUBSCRIBED_RECIPIENTS:
                case (int)ClassAttr.TIME_SYNCHRONIZATION_RECIPIENTS:
                    success = BACNetEncoderSpecialCase.BACBuildRecipientList(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.TIME_OF_RESTART:
                    success = BACNetEncoderSpecialCase.BACBuildTimeOfLastRestart(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.LAST_RESTORE_TIME:
                    success = BACNetEncoderSpecialCase.BACBuildLastRestoreTime(writer, dataNode, tag);
                    break;
                case (int)ClassAttr.ACTIVE_COV_SUBSCRIPTION:
                    success = BACNetEncoderSpecialCase.BACBuildActiveCOVSubscriptionList(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                case (int)ClassAttr.CONSUMED_W_HOUR_READING:
                case (int)ClassAttr.CONSUMED_W_HOUR_READING_OFFSET:
                    success = BACNetEncoderSpecialCase.BACBuildIEIEJConsumedWH(writer, dataNode, tag, useElementIndex, elementIndex);
                    break;
                default:
                    success = false;
                    break;
            }
            return success;
        }

        /// <summary>
        /// Recursively encodes one typed value element, chosen by its lowercase element name. With
        /// open true, the whole value is wrapped in one open/close pair of tag. Nested elements are
        /// encoded with open false and tag + 1, and container types then wrap themselves.
        /// </summary>
        internal static void EncodeAttibuteData(XmlNode dataNode, BACnetWriter writer, byte tag, bool open)
        {
            string type = dataNode.Name;

            if (open)
                writer.WriteOpenCS(tag);

            // A nil or xsi:nil attribute equal to "1" yields Null whatever the element type; a
            // value of "true" does not count.
            if ((dataNode.Attributes["xsi:nil"] != null && dataNode.Attributes["xsi:nil"].Value.Equals("1")) ||
                (dataNode.Attributes["nil"] != null && dataNode.Attributes["nil"].Value.Equals("1")))
            {
                writer.WriteNullAP();
                if (open)
                    writer.WriteCloseCS(tag);
                return;
            }

            switch (type.ToLower())
            {
                case "string":
                    writer.WriteStringAP(dataNode.InnerText);
                    break;
                case "boolean":
                    bool b;
                    // "true" and "false" parse as text, in any letter case; otherwise the text
                    // must be an integer, where nonzero is true.
                    writer.WriteBooleanAP( bool.TryParse(dataNode.InnerText,out b)? b :  Convert.ToBoolean(Convert.ToInt32(dataNode.InnerText)));
                    break;
                case "unsignedlong":
                case "unsignedshort":
                case "unsignedbyte":
                    // Empty text counts as 0 for the numeric, bits and enum types; any other text
                    // must parse, or Convert throws.
                    writer.WriteUnsignedAP(Convert.ToUInt32(((dataNode.InnerText != "") ? dataNode.InnerText : "0")));
                    break;
                case "long":
                case "short":

                    // Both long and short are read as 32-bit signed values, so text outside the
                    // Int32 range throws an OverflowException.
                    writer.WriteSignedAP(Convert.ToInt32(((dataNode.InnerText != "") ? dataNode.InnerText : "0")));
                    break;
                case "float":
                    writer.WriteRealAP(Convert.ToSingle(((dataNode.InnerText != "") ? dataNode.InnerText : "0")));
                    break;
                case "double":
                    writer.WriteDoubleAP(Convert.ToDouble(((dataNode.InnerText != "") ? dataNode.InnerText : "0")));
                    break;
                case "hexbinary":
                    writer.WriteOctetStringAP(OctetString.Parse(dataNode.InnerText));
                    break;
                case "bits":
                    writer.WriteBitStringAP(BitString.Parse(((dataNode.InnerText != "") ? dataNode.InnerText : "0")));
                    break; 
                case "enum":
                    writer.WriteEnumAP(Convert.ToInt32(((dataNode.InnerText != "") ? dataNode.InnerText : "0")));
                    break; 
                case "date":
                    writer.WriteDateAP(BACnetDate.Parse(dataNode.InnerText, "yyyy"));
                    break;
                case "time":
                    writer.WriteTimeAP(BACnetTime.Parse(dataNode.InnerText));
                    break;
                case "bacoid":
                    writer.WriteObjectIdentifierAP(ObjectIdfromXmlNode(dataNode));
                    break;
                case "oid":
                    // oid text must fit in 16 bits and is written as an unsigned value.
                    writer.WriteUnsignedAP(Convert.ToUInt16(dataNode.InnerText));
                    break;
                case "listof":
                case "array":
                    // A container called with open true is already wrapped by the outer pair, so
                    // it only adds its own pair when nested.
                    if (!open)
                        writer.WriteOpenCS(tag);
                    foreach (XmlNode node in dataNode)
                    {
                        // Each child element is itself a typed value. Primitive values ignore tag,
                        // which only matters to nested containers.
                        EncodeAttibuteData(node, writer, Convert.ToByte((tag + 1)), false);
                    }
                    if (!open)
                        writer.WriteCloseCS(tag);
                    break;
                case "struct":
                case "list":
                    if (!open)
                        writer.WriteOpenCS(tag);
                    foreach (XmlNode node in dataNode)
                    {
                        // BL-13961  List Of Refs don't match structure.. of sub tags..
                        EncodeAttibuteData(node.FirstChild, writer, Convert.ToByte((tag + 1)), false);
                    }
                    if (!open)
                        writer.WriteCloseCS(tag);
                    break;
                case "attrref":
                case "objref":
                    if (!open)
                        writer.WriteOpenCS(tag);
                    // The reference layout is the text or Null, then an empty tag + 1 pair, then,
                    // for attrref only, the enum from the id attribute.
                    if (!dataNode.InnerText.Equals(""))
                        writer.WriteStringAP(dataNode.InnerText);
                    else
                        writer.WriteNullAP();
                    writer.WriteOpenCS((byte)(tag + 1));
                    writer.WriteCloseCS((byte)(tag + 1));
                    if (type.ToLower() == "attrref")
                    {
                        writer.WriteEnumAP(Convert.ToUInt16(dataNode.Attributes["id"].Value));
                    }

                    // When a BACoid is present, objref inserts a Null where attrref has its id, so
                    // the object identifier that follows sits at the same position for both.
                    XmlAttribute bacoidAttr = dataNode.Attributes["BACoid"];
                    if (bacoidAttr != null && bacoidAttr.Value != "")
                    {
                        if (type.ToLower() != "attrref")
                            writer.WriteNullAP();
                        // BACoid text takes the form "type:instance".
                        string[] values = bacoidAttr.Value.Split(new char[] { ':' });
                        writer.WriteObjectIdentifierAP(new ObjectIdentifier(Convert.ToUInt32(values[0]), Convert.ToUInt32(values[1])));

                        XmlAttribute addressAttr = dataNode.Attributes["address"];
                        if (addressAttr != null && addressAttr.Value != "")
                        {
                            string hexString = addressAttr.Value;
                            // Address texts shorter than 5 characters write nothing.
                            if (hexString.Length >= 5)//a:4A2102 543bAC1000000000000, this length is without devBacoid
                            {
                                string[] parts = hexString.Split(new char[] { ':' });
                                // The byte count is the number of hex digits before ":" divided by
                                // two. For "00AB:CDEF", numBytes is 2 and the octet string is
                                // parsed from "00ABCDEF".
                                byte numBytes = (byte)(parts[0].Length / 2);
                                string addr = parts[0] + parts[1];
                                writer.WriteUnsignedAP((uint)numBytes);
                                writer.WriteOctetStringAP(OctetString.Parse(addr));
                            }
                        }

                        XmlAttribute devBacoidAttr = dataNode.Attributes["devBACoid"];
                        if (devBacoidAttr != null && devBacoidAttr.Value != "")
                        {
                            // Without an address, two Nulls stand in for the byte count and the
                            // octet string, keeping the device identifier at the same position.
                            if (addressAttr == null || addressAttr.Value.Equals(""))
                            {
                                writer.WriteNullAP();
                                writer.WriteNullAP();
                            }
                            values = devBacoidAttr.Value.Split(new char[] { ':' });
                            writer.WriteObjectIdentifierAP(new ObjectIdentifier(Convert.ToUInt32(values[0]), Convert.ToUInt32(values[1])));
                        }
                    }
                    if (!open)
                        writer.WriteCloseCS(tag);
                    break;
                default:
                    // Unknown element names encode as Null, which is still wrapped when open is
                    // true.
                    writer.WriteNullAP();
                    break;
            }
            if (open)
                writer.WriteCloseCS(tag);
        }

        /// <summary>
        /// The object type comes from the id attribute, or 1023 when it is missing; the instance is
        /// the element's text.
        /// </summary>
        internal static ObjectIdentifier ObjectIdfromXmlNode(XmlNode node)
        {
            return new ObjectIdentifier(((node.Attributes["id"] != null) ? Convert.ToUInt32(node.Attributes["id"].Value) : 1023),
                                                          Convert.ToUInt32(node.InnerText));
        }

        internal static DateTime Timestamp2Datetime(uint ts)
        {
            // Seconds are counted from 1 January 1970 UTC, as MoitoXml.DateTime2Timestamp writes them,
            // and the result is in local time.
            DateTime dt = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
            // A ts of 86400 adds exactly one day to the epoch before conversion to local time.
            dt = dt.AddSeconds(ts).ToLocalTime();
            return dt;
        }
    }
}
