/*
 * Models one audit-trail message and converts it between four forms: XML through XmlSerializer
 * (ToString, FromString, WriteTo), a hand-built XML view for display (UIWriteTo and its helpers),
 * a binary stream (Save and Restore), and a BACnet tagged encoding (Encode and Decode, with
 * EncodeData and DecodeData for each value). All four paths walk the same public fields. The
 * numeric action type in Info picks which one of the Write, Command, Create, Delete, Error or
 * Subsystem sections of Info is read or written. BACnetMaxSize estimates the byte size of the
 * BACnet form from the same fields. Decode must read in the order Encode writes, and Restore in
 * the order Save writes, or every later field is misread.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Xml;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
    /// <summary>
    /// Fields are public so that XmlSerializer maps each one to the element named in its XmlElement
    /// attribute. The root element is audit_msg in the EventAndAudit namespace, and IsNullable =
    /// false means a null root is not written as a nil element.
    /// </summary>
    [Serializable]
    [XmlRoot("audit_msg",
         Namespace = @"http://solretra.com/GarvevexIII/2002/1/EventAndAudit", IsNullable = false)]
    public class AuditMsg
    {
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to build instances in FromString,
        /// so this must stay even though it does nothing.
        /// </summary>
        public AuditMsg()
        {
        }

        [XmlElement("fully_qualified_item_reference")] public string FullyQualifiedItemReference;

        [XmlElement("item_name")] public string ItemName;

        [XmlElement("user")] public string User;

        /// <summary>
        /// Both enum wrappers start as instances built from two zero values rather than null.
        /// Encode and BACnetMaxSize read ClassEnum.e and OriginApplication.e with no null check,
        /// and Restore and Decode replace these instances with fresh ones.
        /// </summary>
        [XmlElement("class_level_enum")] public EnumWrapper ClassEnum = new EnumWrapper((UInt16)0, (UInt16)0);

        [XmlElement("origin_app_enum")] public EnumWrapper OriginApplication = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// Only the sub-section that matches Info.actionType.e.Value is read by UIWriteTo,
        /// BACnetMaxSize, Encode and Decode. Decode fills just that one, so the other sections can
        /// stay null.
        /// </summary>
        [XmlElement("audit_info")] public AuditInfoType Info;

        [XmlElement("creation_timestamp")] public TimeStamp CreationTimestamp;

        [XmlElement("unique_identifier")] public string UniqueIdentifier;

        /// <summary>
        /// Optional. UIWriteTo and Encode skip it when null, and Decode creates it only when a
        /// context tag 6 section follows the action section.
        /// </summary>
        [XmlElement("signature")] public Signature Signature;

        /// <summary>
        /// Written by Save and by Encode under tag 7, but UIWriteTo does not write the annotation
        /// at all.
        /// </summary>
        [XmlElement("annotation")] public Annotation InitialAnnotation;

        /// <summary>
        /// Marked XmlIgnore, and Save, Restore, Encode and Decode never touch it, so its value is
        /// carried by none of the four forms and only lives in memory.
        /// </summary>
        [XmlIgnore] public int AuditId;

        /// <summary>
        /// Starting count in BACnetMaxSize before the size of each string, enum and action section
        /// is added.
        /// </summary>
        const int maxFixedSize = 25;

        [XmlIgnore]
        public static string SchemaFile
        {
            // Static and XmlIgnore, so it names the schema file without becoming an element of the
            // serialized message.
            get { return "audit_msg.xsd"; }
        }

        /// <summary>
        /// Serializes the whole message to an XML string with the same serializer setup as WriteTo,
        /// but into a private buffer that it then returns.
        /// </summary>
        public override string ToString()
        {
            XmlSerializer ser = new XmlSerializer(typeof(AuditMsg));
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            // Maps the Core namespace to the prefix core, so elements of nested types in that
            // namespace are written as core:... instead of getting generated prefixes.
            ns.Add("core", @"http://solretra.com/GarvevexIII/2002/3/Core");
            StringWriter buffer = new StringWriter();
            XmlTextWriter writer = new XmlTextWriter(buffer);
            // Writing empty raw text moves the XmlTextWriter out of its Start state. XmlSerializer
            // writes an XML declaration only when the writer is still in Start, so the returned
            // string begins directly with the audit_msg element.
            writer.WriteRaw("");
            ser.Serialize(writer, this, ns);
            // Closing the writer flushes any pending output into the StringWriter. A StringWriter
            // still returns its text after Close, so reading buffer after this point is valid.
            writer.Close();
            buffer.Close();

            return buffer.ToString();
        }

        /// <summary>
        /// Inverse of ToString. XmlSerializer.Deserialize throws InvalidOperationException when the
        /// text is not well-formed or its root is not audit_msg in the expected namespace.
        /// </summary>
        public static AuditMsg FromString(string xml)
        {
            var ser = new XmlSerializer(typeof(AuditMsg));
            var buffer = new StringReader(xml);
            var m = (AuditMsg)ser.Deserialize(buffer);
            buffer.Close();
            return m;
        }

        /// <summary>
        /// Same serialization as ToString, but onto a writer the caller owns. It neither closes nor
        /// flushes that writer, and it skips the WriteRaw step, so whether a declaration appears
        /// depends on the state the caller leaves the writer in.
        /// </summary>
        public void WriteTo(XmlTextWriter xmlWriter)
        {
            XmlSerializer ser = new XmlSerializer(typeof(AuditMsg));
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            ns.Add("core", @"http://solretra.com/GarvevexIII/2002/3/Core");
            ser.Serialize(xmlWriter, this, ns);
        }

        /// <summary>
        /// Writes a display form of the message by hand with no namespace. Element names match the
        /// XmlSerializer ones, but enums become enum elements with set and text attributes, and
        /// data values become typed child elements. Info, Info.actionType.e and CreationTimestamp
        /// are dereferenced with no null check, so they must be set. Any exception is passed on to
        /// the caller unchanged.
        /// </summary>
        public void UIWriteTo(XmlTextWriter xmlWriter)
        {
            try
            {
                xmlWriter.WriteStartElement("audit_msg");
                xmlWriter.WriteElementString("fully_qualified_item_reference", FullyQualifiedItemReference);
                xmlWriter.WriteElementString("item_name", ItemName);
                xmlWriter.WriteElementString("user", User);
                UIWriteToEnumWrapper(xmlWriter, "class_level_enum", ClassEnum);
                UIWriteToEnumWrapper(xmlWriter, "origin_app_enum", OriginApplication);
                xmlWriter.WriteStartElement("audit_info");
                UIWriteToEnumWrapper(xmlWriter, "action_type_enum", Info.actionType);
                // The action value selects the section: 0 write, 1 command, 2 create, 3 delete, 4
                // error, 5 subsystem. Any other value leaves audit_info holding only
                // action_type_enum.
                switch (Info.actionType.e.Value)
                {
                        case 0:
                        xmlWriter.WriteStartElement("write_info");
                        UIWriteToEnumWrapper(xmlWriter, "property_enum", Info.WriteInfo.propertyEnum);
                        UIWriteToEnumWrapper(xmlWriter, "status_enum", Info.WriteInfo.statusEnum);
                        UiWriteToDataWrapper(xmlWriter, "pre_value", Info.WriteInfo.preValue);
                        UiWriteToDataWrapper(xmlWriter, "post_value", Info.WriteInfo.postValue);
                        xmlWriter.WriteEndElement(); // write_info
                        break;
                        case 1:
                        xmlWriter.WriteStartElement("command_info");
                        UIWriteToEnumWrapper(xmlWriter, "command_enum", Info.CommandInfo.commandEnum);
                        UIWriteToEnumWrapper(xmlWriter, "status_enum", Info.CommandInfo.statusEnum);
                        UiWriteToDataWrapper(xmlWriter, "pre_value", Info.CommandInfo.preValue);
                        UiWriteToDataWrapper(xmlWriter, "post_value", Info.CommandInfo.postValue);
                        // The count comes from nbrParameters and not from the array. The
                        // parameters element is always written, and it is empty when the array is
                        // null.
                        xmlWriter.WriteElementString("number_parameters", Info.CommandInfo.nbrParameters.ToString());
                        xmlWriter.WriteStartElement("parameters");

                        if (Info.CommandInfo.parameters != null)
                        {
                            for (int i = 0; i < Info.CommandInfo.parameters.Length; i++)
                            {
                                // Null entries, and entries whose value is null, are skipped by
                                // UiWriteToDataWrapper. For example, an array of three with one
                                // null entry gives number_parameters from nbrParameters but only
                                // two parameter elements.
                                UiWriteToDataWrapper(xmlWriter,"parameter",Info.CommandInfo.parameters[i]);
                            }
                        }

                        xmlWriter.WriteEndElement(); // parameters
                        xmlWriter.WriteEndElement(); // command_info
                        break;
                        case 4:
                        xmlWriter.WriteStartElement("error_info");
                        xmlWriter.WriteElementString("error_string", Info.ErrorInfo.errorStr);
                        xmlWriter.WriteEndElement(); // error_info
                        break;
                        case 2:
                        xmlWriter.WriteStartElement("create_info");
                        UIWriteToEnumWrapper(xmlWriter, "status_enum", Info.CreateInfo.statusEnum);
                        xmlWriter.WriteEndElement(); // create_info
                        break;
                        case 3:
                        xmlWriter.WriteStartElement("delete_info");
                        UIWriteToEnumWrapper(xmlWriter, "status_enum", Info.DeleteInfo.statusEnum);
                        xmlWriter.WriteEndElement(); // delete_info
                        break;
                        case 5:
                        xmlWriter.WriteStartElement("subsystem_info");
                        UIWriteToEnumWrapper(xmlWriter, "description_enum", Info.SubsystemInfo.descriptionEnum);
                        UiWriteToDataWrapper(xmlWriter, "pre_value", Info.SubsystemInfo.preValue);
                        UiWriteToDataWrapper(xmlWriter, "post_value", Info.SubsystemInfo.postValue);
                        xmlWriter.WriteEndElement(); // subsystem_info
                        break;
                }

                xmlWriter.WriteEndElement(); // audit_info
                xmlWriter.WriteStartElement("creation_timestamp");
                UIWriteToEnumWrapper(xmlWriter, "time_zone_enum", CreationTimestamp.TimeZoneEnum);
                // The time is written as the preformatted UTC string that TimeStamp exposes; no
                // formatting happens here.
                xmlWriter.WriteElementString("utc_date_time", CreationTimestamp.FormattedUtcDateTime);
                xmlWriter.WriteEndElement(); // creation_timestamp
                xmlWriter.WriteElementString("unique_identifier", UniqueIdentifier);

                // Signature name and reason go out as attributes of an empty signature element
                // rather than as child elements.
                if (this.Signature != null)
                {
                    xmlWriter.WriteStartElement("signature") ;
                    xmlWriter.WriteAttributeString("name", this.Signature.Name);
                    xmlWriter.WriteAttributeString("reason", this.Signature.Reason);
                    xmlWriter.WriteEndElement();
                }

                xmlWriter.WriteEndElement(); // audit_msg
            }
            catch (Exception)
            {
                throw;
            }
        }
        // Need to provide a tag to write as an open element with an attribute...
        private void UIWriteToEnumWrapper(XmlTextWriter xmlWriter, string outerTag, EnumWrapper myEnum)
        {
            // Writes nothing when the wrapper or its inner enum is null, so a missing enum leaves
            // no element at all instead of an empty one. A null outerTag writes the enum element
            // bare, with no wrapper around it.
            if (null != myEnum && myEnum.e != null)
            {
                if (outerTag != null)
                {
                    xmlWriter.WriteStartElement(outerTag);
                }

                UIWriteToXmlEnum(xmlWriter, myEnum.e);

                if (outerTag != null)
                {
                    xmlWriter.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Produces one enum element whose text is the numeric Value, with set and text attributes
        /// added only when non-null. For example, set "A", a null text and Value 3 give &lt;enum
        /// set="A"&gt;3&lt;/enum&gt;.
        /// </summary>
        private void UIWriteToXmlEnum(XmlTextWriter xmlWriter, XmlEnum myEnum)
        {
            if (myEnum != null)
            {
                xmlWriter.WriteStartElement("enum");

                if (myEnum.set != null)
                {
                    xmlWriter.WriteAttributeString("set", myEnum.set);
                }

                if (myEnum.text != null)
                {
                    xmlWriter.WriteAttributeString("text", myEnum.text);
                }

                xmlWriter.WriteString(myEnum.Value.ToString());
                xmlWriter.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes nothing unless the wrapper, its d member and its Value are all non-null. Because
        /// of that, a none-typed value only shows up here when Value is non-null. The layout is
        /// outerTag, then data, then an optional uniqueProp, then one element named after
        /// ValueElementName.
        /// </summary>
        private void UiWriteToDataWrapper(XmlTextWriter xmlWriter, string outerTag, DataWrapper myData)
        {
            if (myData != null && myData.d != null && myData.d.Value != null)
            {
                if (outerTag != null)
                {
                    xmlWriter.WriteStartElement(outerTag);
                }
                xmlWriter.WriteStartElement("data");

                if (myData.d.uniqueProp != null)
                {
                    xmlWriter.WriteStartElement("uniqueProp");

                    // A numeric prop writes unit and precision only when present. The propID and
                    // Value attributes come from the propId and lowercase value fields, and the
                    // element text comes from the separate Value member.
                    var nump = myData.d.uniqueProp.Item as uniquePropNumericProp;

                    if (nump != null)
                    {
                        xmlWriter.WriteStartElement("numericProp");
                        var np = nump;

                        if (np.unit != null)
                        {
                            xmlWriter.WriteStartElement("unit");
                            if (np.unit.propId != null)
                                xmlWriter.WriteAttributeString("propID", np.unit.propId);
                            if (np.unit.value != null)
                                xmlWriter.WriteAttributeString("Value", np.unit.value);
                            xmlWriter.WriteString(np.unit.Value);
                            xmlWriter.WriteEndElement(); // unit
                        }
                        if (np.precision != null)
                        {
                            xmlWriter.WriteStartElement("precision");
                            if (np.precision.propId != null)
                                xmlWriter.WriteAttributeString("propID", np.precision.propId);
                            if (np.precision.value != null)
                                xmlWriter.WriteAttributeString("Value", np.precision.value);
                            xmlWriter.WriteString(np.precision.Value);
                            xmlWriter.WriteEndElement(); // precision
                        }

                        xmlWriter.WriteEndElement(); // numericProp
                    }
                    else if (myData.d.uniqueProp.Item is uniquePropDateProp)
                    {
                        // All eight date flags are written as attributes using bool.ToString, so
                        // they appear as True or False.
                        uniquePropDateProp dateProp = (uniquePropDateProp)myData.d.uniqueProp.Item;

                        xmlWriter.WriteStartElement("dateProp");

                        xmlWriter.WriteAttributeString("displayYear", dateProp.displayYear.ToString());
                        xmlWriter.WriteAttributeString("displayMonth", dateProp.displayMonth.ToString());
                        xmlWriter.WriteAttributeString("displayDayMonth", dateProp.displayDayMonth.ToString());
                        xmlWriter.WriteAttributeString("displayDayWeek", dateProp.displayDayWeek.ToString());
                        xmlWriter.WriteAttributeString("allowNoYear", dateProp.allowNoYear.ToString());
                        xmlWriter.WriteAttributeString("allowNoMonth", dateProp.allowNoMonth.ToString());
                        xmlWriter.WriteAttributeString("allowNoDayMonth", dateProp.allowNoDayMonth.ToString());
                        xmlWriter.WriteAttributeString("allowNoDayWeek", dateProp.allowNoDayWeek.ToString());

                        xmlWriter.WriteEndElement(); // dateProp
                    }
                    else if (myData.d.uniqueProp.Item is uniquePropTimeProp)
                    {
                        // Same layout as the date prop, with eight time flags written as
                        // attributes.
                        uniquePropTimeProp timeProp = (uniquePropTimeProp)myData.d.uniqueProp.Item;

                        xmlWriter.WriteStartElement("timeProp");

                        xmlWriter.WriteAttributeString("displayHour", timeProp.displayHour.ToString());
                        xmlWriter.WriteAttributeString("displayMinute", timeProp.displayMinute.ToString());
                        xmlWriter.WriteAttributeString("displaySecond", timeProp.displaySecond.ToString());
                        xmlWriter.WriteAttributeString("displayFractSecond", timeProp.displayFractSecond.ToString());
                        xmlWriter.WriteAttributeString("allowNoHour", timeProp.allowNoHour.ToString());
                        xmlWriter.WriteAttributeString("allowNoMinute", timeProp.allowNoMinute.ToString());
                        xmlWriter.WriteAttributeString("allowNoSecond", timeProp.allowNoSecond.ToString());
                        xmlWriter.WriteAttributeString("allowNoFractSecond", timeProp.allowNoFractSecond.ToString());

                        xmlWriter.WriteEndElement(); // timeProp
                    }
                    else
                    {
                        // Any other uniqueProp item is shown as a string element holding the
                        // literal prefix followed by the category.
                        xmlWriter.WriteElementString("string", "XXX " + myData.d.uniqueProp.category);
                    }

                    xmlWriter.WriteEndElement(); // uniqueProp
                }

                // The element name mirrors the ParmDataType. Every non-enum value is written as
                // Value.ToString(). The enum case goes through UIWriteToXmlEnum, which writes
                // nothing if Value is not an XmlEnum, because the as cast then yields null.
                switch (myData.d.ValueElementName)
                {
                        case ParmDataType.none:
                        // A none value still gets an empty none element, so the data element
                        // always has a value child.
                        xmlWriter.WriteElementString("none", string.Empty);
                        break;
                        case ParmDataType.boolean:
                        xmlWriter.WriteElementString("boolean", myData.d.Value.ToString());
                        break;
                        case ParmDataType.unsignedLong:
                        xmlWriter.WriteElementString("unsignedLong", myData.d.Value.ToString());
                        break;
                        case ParmDataType.@long:
                        xmlWriter.WriteElementString("long", myData.d.Value.ToString());
                        break;
                        case ParmDataType.@float:
                        xmlWriter.WriteElementString("float", myData.d.Value.ToString());
                        break;
                        case ParmDataType.@double:
                        xmlWriter.WriteElementString("double", myData.d.Value.ToString());
                        break;
                        case ParmDataType.@string:
                        xmlWriter.WriteElementString("string", myData.d.Value.ToString());
                        break;
                        case ParmDataType.@enum:
                            UIWriteToXmlEnum(xmlWriter, myData.d.Value as XmlEnum);
                        break;
                        case ParmDataType.unsignedByte:
                        xmlWriter.WriteElementString("unsignedByte", myData.d.Value.ToString());
                        break;
                        case ParmDataType.@short:
                        xmlWriter.WriteElementString("short", myData.d.Value.ToString());
                        break;
                        case ParmDataType.unsignedShort:
                        xmlWriter.WriteElementString("unsignedShort", myData.d.Value.ToString());
                        break;
                        case ParmDataType.date:
                        xmlWriter.WriteElementString("date", myData.d.Value.ToString());
                        break;
                        case ParmDataType.time:
                        xmlWriter.WriteElementString("time", myData.d.Value.ToString());
                        break;
                        default:
                        // Types not listed above are shown as a string element naming the
                        // ParmDataType, with the same prefix used for unknown uniqueProp items.
                        xmlWriter.WriteElementString("string", "XXX " + myData.d.ValueElementName.ToString());
                        break;
                }
                xmlWriter.WriteEndElement(); // data
                
                if (outerTag != null)
                {
                    xmlWriter.WriteEndElement(); // outerTag
                }
            }
        }
        
        /// <summary>
        /// Writes the fields in a fixed order through each type's static Save helper. Restore reads
        /// them back in exactly this order, so adding, removing or reordering a field here must be
        /// matched there. AuditId is not written.
        /// </summary>
        public void Save(BinaryWriter writer)
        {
            StringUtility.SaveString(FullyQualifiedItemReference, writer);
            StringUtility.SaveString(ItemName, writer);
            StringUtility.SaveString(User, writer);
            EnumWrapper.Save(ClassEnum, writer);
            EnumWrapper.Save(OriginApplication, writer);
            AuditInfoType.Save(Info, writer);
            TimeStamp.Save(CreationTimestamp, writer);
            StringUtility.SaveString(UniqueIdentifier, writer);            
            AuditTrails.Signature.Save(Signature, writer);
            Annotation.Save(InitialAnnotation, writer);
        }
        
        /// <summary>
        /// Replaces every serialized field with what it reads. The wrapper instances set by the
        /// field initializers are discarded in favour of the restored ones.
        /// </summary>
        public void Restore(BinaryReader reader)
        {
            FullyQualifiedItemReference = StringUtility.RestoreString(reader);
            ItemName = StringUtility.RestoreString(reader);
            User = StringUtility.RestoreString(reader);
            ClassEnum = EnumWrapper.Restore(reader);
            OriginApplication = EnumWrapper.Restore(reader);
            Info = AuditInfoType.Restore(reader);
            CreationTimestamp = TimeStamp.Restore(reader);
            UniqueIdentifier = StringUtility.RestoreString(reader);
            Signature = AuditTrails.Signature.Restore(reader);
            InitialAnnotation = Annotation.Restore(reader);
        }
        
        /// <summary>
        /// Estimates the largest BACnet encoding of this message by adding a fixed base, the tagged
        /// size of each string, GetEnumSize for each enum, and per-section costs chosen by the
        /// action value. For a delete action (value 3) the result is 25 plus five string sizes,
        /// plus four GetEnumSize results, plus the two one-byte section tags. Unlike Encode, this
        /// getter needs Info and CreationTimestamp to be non-null.
        /// </summary>
        public int BACnetMaxSize
        {
            get
            {
                int size = maxFixedSize;
                size += TaggedValue.CalculateSize(FullyQualifiedItemReference);
                size += TaggedValue.CalculateSize(ItemName);
                size += TaggedValue.CalculateSize(User);
                size += TaggedValue.CalculateSize(UniqueIdentifier);
                size += TaggedValue.CalculateSize(CreationTimestamp.FormattedUtcDateTime);
                size += GetEnumSize(ClassEnum.e);
                size += GetEnumSize(OriginApplication.e);
                size += GetEnumSize(Info.actionType.e);
                size += 1; // to cover the open/close tag.
                // Uses the same action-value cases as Encode, so the section that is sized is the
                // one that gets encoded.
                switch (Info.actionType.e.Value)
                {
                        case 0:
                        size += GetEnumSize(Info.WriteInfo.propertyEnum.e) + GetEnumSize(Info.WriteInfo.statusEnum.e) + GetDataSize(Info.WriteInfo.preValue) + GetDataSize(Info.WriteInfo.postValue);
                        break;
                        case 1:
                        size += GetEnumSize(Info.CommandInfo.commandEnum.e) + GetEnumSize(Info.CommandInfo.statusEnum.e);

                        // Explicit null checks here only repeat GetDataSize, which already returns
                        // 0 for null.
                        if (Info.CommandInfo.preValue != null)
                        {
                            size += GetDataSize(Info.CommandInfo.preValue);
                        }

                        if (Info.CommandInfo.postValue != null)
                        {
                            size += GetDataSize(Info.CommandInfo.postValue);
                        }

                        if (Info.CommandInfo.parameters != null)
                        {
                            // Mirrors Encode's open tag 2, unsigned count, each value and close
                            // tag 2. For example, two boolean parameters without uniqueProp cost 1
                            // + 5 + 4 + 4 + 1 = 15.
                            size += 1;  // section tag
                            size += 5;  // array size
                            for (int i = 0; i < Info.CommandInfo.parameters.Length; i++)
                            {
                                // Null entries add nothing here.
                                if (Info.CommandInfo.parameters[i] != null)
                                    size += GetDataSize(Info.CommandInfo.parameters[i]);
                            }

                            size += 1; // closing tag
                        }
                        break;
                        case 4:
                        // The error section only adds the tagged size of its string; no section
                        // tags are counted for it.
                        size += TaggedValue.CalculateSize(Info.ErrorInfo.errorStr);
                        break;
                        case 2:
                        size += GetEnumSize(Info.CreateInfo.statusEnum.e);
                        break;
                        case 3:
                        size += GetEnumSize(Info.DeleteInfo.statusEnum.e);
                        break;
                        case 5:
                        size += GetEnumSize(Info.SubsystemInfo.descriptionEnum.e) + GetDataSize(Info.SubsystemInfo.preValue) + GetDataSize(Info.SubsystemInfo.postValue);
                        size += 3; // 3 Tags for these elements.  There are no VSAT eq for these.  The enum
                        // data wrapper only use 1 tag on BACnet
                        break;
                }
                size++;  // to cover the close tag for the audit_info section.

                return size;
            }
        }
        
        /// <summary>
        /// Counts only the enum's set string plus a fixed 8, whatever the numeric value. A set
        /// whose tagged size is n therefore costs n + 8. xmlEnum must be non-null.
        /// </summary>
        int GetEnumSize(XmlEnum xmlEnum)
        {
            return 5 + TaggedValue.CalculateSize(xmlEnum.set) + 3;
        }

        
        /// <summary>
        /// Returns 0 for a null wrapper, but otherwise assumes data.d is set. It adds an optional
        /// uniqueProp block with two tag bytes on each side, then one open byte, the value cost and
        /// one close byte. For example, a boolean with no uniqueProp costs 1 + 2 + 1 = 4, and a
        /// boolean with a date prop costs 2 + 16 + 2 + 1 + 2 + 1 = 24.
        /// </summary>
        int GetDataSize(DataWrapper data)
        {
            int size = 0;
            if (data == null)
            {
                return size;
            }

            if (data.d.uniqueProp != null)
            {
                size = size + 2; // open/close tags
                if(data.d.uniqueProp.Item is uniquePropNumericProp)
                {
                    uniquePropNumericProp np = (uniquePropNumericProp)data.d.uniqueProp.Item;

                    // Each present unit or precision costs 5 plus the tagged size of its Value
                    // text.
                    if(np.unit != null)
                        size = size + 5 + TaggedValue.CalculateSize(np.unit.Value);
                    if(np.precision != null)
                        size = size + 5 + TaggedValue.CalculateSize(np.precision.Value);
                }
                else if(data.d.uniqueProp.Item is uniquePropDateProp)
                {
                    size = size + 16; // 8 attributes all maxed out
                }
                else if (data.d.uniqueProp.Item is uniquePropTimeProp)
                {
                    size = size + 16; // 8 attributes all maxed out
                }
                else
                {
                    // Any other uniqueProp kind is sized by its category as a string.
                    size = size + 5 + TaggedValue.CalculateSize(data.d.uniqueProp.category.ToString());
                }

                size = size + 2; // open/close tags
            }

            size = size + 1; // open tag

            switch (data.d.ValueElementName)
            {
                case ParmDataType.boolean:
                    size = size + 2; // 1 bit
                    break;
                case ParmDataType.unsignedLong:
                    size += 5; // max of 5 uint8s
                    break;
                case ParmDataType.@long:
                    size += 5; // max of 5 tags. 
                    break;
                case ParmDataType.@float:
                    size += 5; // 1 tag and 4 uint8s
                    break;
                case ParmDataType.@double:
                    size += 10; // 1 tag and 8 uint8s
                    break;
                case ParmDataType.@string:
                    // The cast requires Value to hold a string and throws InvalidCastException
                    // otherwise. The same holds for date and time below.
                    size += 5 + TaggedValue.CalculateSize((string)data.d.Value);
                    break;
                case ParmDataType.@enum:
                    // Requires Value to be an XmlEnum, the same object that EncodeData encodes
                    // inside tag 9.
                    size += GetEnumSize((XmlEnum)data.d.Value);
                    break;
                case ParmDataType.unsignedByte:
                    size += 2; // 1 Tag and  1 byte
                    break;
                case ParmDataType.@short:
                    size += 3; // 2 byte tag and 1 byte
                    break;
                case ParmDataType.unsignedShort:
                    size += 5;
                    break;
                case ParmDataType.date:
                    size += 5 + TaggedValue.CalculateSize((string)data.d.Value);
                    break;
                case ParmDataType.time:
                    size += 5 + TaggedValue.CalculateSize((string)data.d.Value);
                    break;
                case ParmDataType.none:
                    // An empty value section costs only its open and close bytes, which is 2 in
                    // total.
                    break;
                default:
                    // Unlisted types are costed like EncodeData's default case, which writes the
                    // type itself as a small unsigned value.
                    size += 5;
                    break;
            }

            size = size+1; // close tag

            return size;
        }

        /// <summary>
        /// Writes four strings and the timestamp string in a fixed order, then the class, origin
        /// and action enums, then one context-tagged action section. The optional signature follows
        /// under tag 6 and the optional annotation under tag 7. Section tags do not equal action
        /// values for three kinds: error (4) uses tag 2, create (2) uses tag 3 and delete (3) uses
        /// tag 4, and Decode relies on that same mapping.
        /// </summary>
        public void Encode(BACnetWriter wrtr)
        {
            wrtr.WriteStringAP(FullyQualifiedItemReference);
            wrtr.WriteStringAP(ItemName);
            wrtr.WriteStringAP(User);
            wrtr.WriteStringAP(UniqueIdentifier);

            // A null timestamp is replaced by a new TimeStamp's formatted string, so Encode writes
            // a fifth string in every case and Decode's fifth ReadStringAP stays aligned.
            string ts = CreationTimestamp == null ? new TimeStamp().FormattedUtcDateTime : CreationTimestamp.FormattedUtcDateTime;
            wrtr.WriteStringAP(ts);

            ClassEnum.e.Encode(wrtr);
            OriginApplication.e.Encode(wrtr);

            // With a null Info neither the action enum nor any section is written.
            if (Info != null)
            {
                Info.actionType.e.Encode(wrtr);
                switch (Info.actionType.e.Value)
                {
                        case 0:
                        wrtr.WriteOpenCS(0);
                        Info.WriteInfo.propertyEnum.e.Encode(wrtr);
                        Info.WriteInfo.statusEnum.e.Encode(wrtr);
                        // The pre value is nested in tag 0 and the post value in tag 1, and each
                        // is optional. Decode tells them apart by peeking at the tag number.
                        if (Info.WriteInfo.preValue != null)
                        {
                            wrtr.WriteOpenCS(0);
                            EncodeData(wrtr, Info.WriteInfo.preValue);
                            wrtr.WriteCloseCS(0);
                        }
                        if (Info.WriteInfo.postValue != null)
                        {
                            wrtr.WriteOpenCS(1);
                            EncodeData(wrtr, Info.WriteInfo.postValue);
                            wrtr.WriteCloseCS(1);
                        }
                        wrtr.WriteCloseCS(0);
                        break;
                        case 1:
                        wrtr.WriteOpenCS(1);
                        Info.CommandInfo.commandEnum.e.Encode(wrtr);
                        Info.CommandInfo.statusEnum.e.Encode(wrtr);
                        if (Info.CommandInfo.preValue != null)
                        {
                            wrtr.WriteOpenCS(0);
                            EncodeData(wrtr, Info.CommandInfo.preValue);
                            wrtr.WriteCloseCS(0);
                        }
                        if (Info.CommandInfo.postValue != null)
                        {
                            wrtr.WriteOpenCS(1);
                            EncodeData(wrtr, Info.CommandInfo.postValue);
                            wrtr.WriteCloseCS(1);
                        }

                        // The count is the array length. Each entry goes through EncodeData, so a
                        // null entry becomes an empty value section that decodes as none rather
                        // than being dropped.
                        if (Info.CommandInfo.parameters != null)
                        {
                            wrtr.WriteOpenCS(2);
                            wrtr.WriteUnsignedAP(Info.CommandInfo.parameters.Length);

                            for (int i = 0; i < Info.CommandInfo.parameters.Length; i++)
                            {
                                EncodeData(wrtr, Info.CommandInfo.parameters[i]);
                            }
                            wrtr.WriteCloseCS(2);
                        }
                        wrtr.WriteCloseCS(1);

                        break;
                        case 4:
                        wrtr.WriteOpenCS(2);
                        wrtr.WriteStringAP(Info.ErrorInfo.errorStr);
                        wrtr.WriteCloseCS(2);
                        break;
                        case 2:
                        wrtr.WriteOpenCS(3);
                        Info.CreateInfo.statusEnum.e.Encode(wrtr);
                        wrtr.WriteCloseCS(3);
                        break;
                        case 3:
                        wrtr.WriteOpenCS(4);
                        Info.DeleteInfo.statusEnum.e.Encode(wrtr);
                        wrtr.WriteCloseCS(4);
                        break;
                        case 5:
                        wrtr.WriteOpenCS(5);
                        Info.SubsystemInfo.descriptionEnum.e.Encode(wrtr);
                        if (Info.SubsystemInfo.preValue != null)
                        {
                            wrtr.WriteOpenCS(0);
                            EncodeData(wrtr, Info.SubsystemInfo.preValue);
                            wrtr.WriteCloseCS(0);
                        }
                        if (Info.SubsystemInfo.postValue != null)
                        {
                            wrtr.WriteOpenCS(1);
                            EncodeData(wrtr, Info.SubsystemInfo.postValue);
                            wrtr.WriteCloseCS(1);
                        }
                        wrtr.WriteCloseCS(5);
                        break;
                }
            }
            if (Signature != null)
            {
                // The signature carries exactly two strings, name then reason, which Decode reads
                // back in the same order.
                wrtr.WriteOpenCS(6);
                wrtr.WriteStringAP(Signature.Name);
                wrtr.WriteStringAP(Signature.Reason);
                wrtr.WriteCloseCS(6);
            }

            if (InitialAnnotation != null)
            {
                wrtr.WriteOpenCS(7);
                wrtr.WriteStringAP(InitialAnnotation.Text);
                wrtr.WriteCloseCS(7);
            }
        }

        /// <summary>
        /// Writes one value as an optional uniqueProp section under tag 0, then a value section
        /// under tag 1 holding a single context-tagged primitive. The tag number of that primitive
        /// identifies the type, and DecodeData switches on the same numbers.
        /// </summary>
        private void EncodeData(BACnetWriter wrtr, DataWrapper data)
        {
            if (data == null)
            {
                // For null data only the value section is opened. Together with the close at the
                // end of this method, it forms an empty value section that DecodeData reads as
                // ParmDataType.none.
                wrtr.WriteOpenCS(1);
            }
            else
            {
                if (data.d.uniqueProp != null)
                {
                    wrtr.WriteOpenCS(0); // opening tag for uniqueProp

                    if (data.d.uniqueProp.Item is uniquePropNumericProp)
                    {
                        uniquePropNumericProp np = (uniquePropNumericProp)data.d.uniqueProp.Item;
                        wrtr.WriteOpenCS(0);
                        // Unit and precision are sent as enums under tags 1 and 2, parsed from the
                        // lowercase value strings. The Value text is not encoded. ushort.Parse
                        // throws on non-numeric text or numbers above 65535.
                        if(np.unit != null && np.unit.value != null)
                            wrtr.WriteEnumCS(ushort.Parse(np.unit.value), 1);
                        if(np.precision != null && np.precision.value != null)
                            wrtr.WriteEnumCS(ushort.Parse(np.precision.value), 2);
                        wrtr.WriteCloseCS(0);
                    }
                    else if(data.d.uniqueProp.Item is uniquePropDateProp)
                    {
                        uniquePropDateProp dp = (uniquePropDateProp)data.d.uniqueProp.Item;
                        // The eight flags go out as application-tagged booleans in a fixed order.
                        // DecodeData reads them back in the same order with no field names, so the
                        // order is the contract.
                        wrtr.WriteOpenCS(1);
                        wrtr.WriteBooleanAP(dp.displayYear);
                        wrtr.WriteBooleanAP(dp.displayMonth);
                        wrtr.WriteBooleanAP(dp.displayDayMonth);
                        wrtr.WriteBooleanAP(dp.displayDayWeek);
                        wrtr.WriteBooleanAP(dp.allowNoYear);
                        wrtr.WriteBooleanAP(dp.allowNoMonth);
                        wrtr.WriteBooleanAP(dp.allowNoDayMonth);
                        wrtr.WriteBooleanAP(dp.allowNoDayWeek);
                        wrtr.WriteCloseCS(1);
                    }
                    else if (data.d.uniqueProp.Item is uniquePropTimeProp)
                    {
                        uniquePropTimeProp tp = (uniquePropTimeProp)data.d.uniqueProp.Item;
                        wrtr.WriteOpenCS(2);
                        wrtr.WriteBooleanAP(tp.displayHour);
                        wrtr.WriteBooleanAP(tp.displayMinute);
                        wrtr.WriteBooleanAP(tp.displaySecond);
                        wrtr.WriteBooleanAP(tp.displayFractSecond);
                        wrtr.WriteBooleanAP(tp.allowNoHour);
                        wrtr.WriteBooleanAP(tp.allowNoMinute);
                        wrtr.WriteBooleanAP(tp.allowNoSecond);
                        wrtr.WriteBooleanAP(tp.allowNoFractSecond);
                        wrtr.WriteCloseCS(2);
                    }
                    else
                    {
                        wrtr.WriteOpenCS(3);
                        // Any other kind is sent as its category string under tag 3.
                        wrtr.WriteStringAP(data.d.uniqueProp.category.ToString());
                        wrtr.WriteCloseCS(3);
                    }
                    wrtr.WriteCloseCS(0); // closing tag
                }

                wrtr.WriteOpenCS(1);
                // Value tags: boolean 1, unsignedLong 2, long 3, float 4, double 5, string 7, enum
                // 9 (nested), date 10, time 11, unsignedByte 16, short 17, unsignedShort 18.
                switch (data.d.ValueElementName)
                {
                    case ParmDataType.boolean:
                        wrtr.WriteBooleanCS((bool)data.d.Value, 1);
                        break;
                    case ParmDataType.unsignedLong:
                        // Convert.ToUInt32 accepts a boxed number or a numeric string, which
                        // matters because DecodeData stores unsigned values as strings.
                        wrtr.WriteUnsignedCS(Convert.ToUInt32(data.d.Value), 2);
                        break;
                    case ParmDataType.@long:
                        // Values outside the Int32 range make Convert.ToInt32 throw
                        // OverflowException.
                        wrtr.WriteSignedCS(Convert.ToInt32(data.d.Value), 3);
                        break;
                    case ParmDataType.@float:
                        // An unboxing cast needs Value to be exactly a boxed float, and a boxed
                        // double would throw. The double and boolean cases below have the same
                        // requirement.
                        wrtr.WriteRealCS((float)data.d.Value, 4);
                        break;
                    case ParmDataType.@double:
                        wrtr.WriteDoubleCS((double)data.d.Value, 5);
                        break;
                    case ParmDataType.@string:
                        wrtr.WriteStringCS((string)data.d.Value, 7);
                        break;
                    case ParmDataType.@enum:
                        
                        XmlEnum enm = (XmlEnum)data.d.Value;
                        // The enum is nested in its own open/close tag 9 because XmlEnum.Encode
                        // can write more than one item.
                        wrtr.WriteOpenCS(9);
                        enm.Encode(wrtr);
                        wrtr.WriteCloseCS(9);
                        break;
                    case ParmDataType.unsignedByte:
                        // Going through ToString lets both a number and a numeric string work. For
                        // example, "200" encodes as 200, while "300" makes Convert.ToByte throw
                        // OverflowException.
                        wrtr.WriteUnsignedCS(Convert.ToByte(data.d.Value.ToString()), 16);
                        break;
                    case ParmDataType.@short:
                        wrtr.WriteSignedCS(Convert.ToInt16(data.d.Value.ToString()), 17);
                        break;
                    case ParmDataType.unsignedShort:
                        wrtr.WriteUnsignedCS(Convert.ToUInt16(data.d.Value), 18);
                        break;
                    case ParmDataType.date:
                        wrtr.WriteStringCS((string)data.d.Value, 10);
                        break;
                    case ParmDataType.time:
                        wrtr.WriteStringCS((string)data.d.Value, 11);
                        break;
                    case ParmDataType.none:
                        // A none value writes nothing, leaving an empty value section.
                        break;
                    default:
                        // Unlisted types send the ParmDataType itself as an unsigned value under
                        // tag 0. DecodeData's case 0 casts it back, so only the type survives a
                        // round trip and the value is lost.
                        wrtr.WriteUnsignedCS((byte)data.d.ValueElementName, 0);
                        break;
                }
            }

            // Closes the value section on both branches, including the null-data branch that only
            // opened it.
            wrtr.WriteCloseCS(1);
        }

        /// <summary>
        /// Reads fields in the order Encode writes them and fills this instance in place. The
        /// action value chooses which section to parse, and the optional signature, annotation and
        /// tag 8 parts are found by peeking at the next tag number.
        /// </summary>
        public void Decode(BACnetReader rdr)
        {
            byte tagNum = 0x7f;

            FullyQualifiedItemReference = rdr.ReadStringAP();
            ItemName = rdr.ReadStringAP();
            User = rdr.ReadStringAP();
            UniqueIdentifier = rdr.ReadStringAP();

            // The timestamp is built from the current UTC time and a zero argument, and its
            // formatted string is then overwritten with the decoded one.
            CreationTimestamp = new TimeStamp(TimeStamp.DateTimeUtcNow, 0);
            CreationTimestamp.FormattedUtcDateTime = rdr.ReadStringAP();
            ClassEnum = new EnumWrapper(XmlEnum.Decode(rdr));
            OriginApplication = new EnumWrapper(XmlEnum.Decode(rdr));

            Info = new AuditInfoType();
            Info.actionType = new EnumWrapper(XmlEnum.Decode(rdr));
            // An action value outside 0 to 5 reads no section and leaves every sub-section of Info
            // null.
            switch (Info.actionType.e.Value)
            {
                case 0: // Write.
                    {
                        Write write = new Write();
                        rdr.ReadOpenTag(0);
                        write.propertyEnum = new EnumWrapper(XmlEnum.Decode(rdr));
                        write.statusEnum = new EnumWrapper(XmlEnum.Decode(rdr));

                        // PeekForOpen separates an optional pre or post value from the section's
                        // close tag 0. After a pre value, the tag is peeked again only if the
                        // section does not close. If it closes, tagNum stays 0 and the post test
                        // fails. With only a post value present, tagNum is 1 straight away.
                        if (rdr.PeekForOpen())
                        {
                            tagNum = rdr.PeekAtTagNumber();
                            if (tagNum == 0)
                            {
                                rdr.ReadOpenTag(0); // preValue
                                write.preValue = DecodeData(rdr);
                                rdr.ReadCloseTag(0); // preValue
                                if (!rdr.PeekForClose())
                                {
                                    tagNum = rdr.PeekAtTagNumber();
                                }
                            }
                            if (tagNum == 1)
                            {
                                rdr.ReadOpenTag(1); // postValue
                                write.postValue = DecodeData(rdr);
                                rdr.ReadCloseTag(1);
                            }
                        }

                        // Closes the write section opened under tag 0.
                        rdr.ReadCloseTag(0);
                        Info.WriteInfo = write;
                        break;
                    }
                case 1: // Command.
                    {
                        Command command = new Command();
                        rdr.ReadOpenTag(1);
                        command.commandEnum = new EnumWrapper(XmlEnum.Decode(rdr));
                        command.statusEnum = new EnumWrapper(XmlEnum.Decode(rdr));
                        if (rdr.PeekForOpen())
                        {

                            tagNum = rdr.PeekAtTagNumber();
                            if (tagNum == 0)
                            {
                                rdr.ReadOpenTag(0); // preValue
                                command.preValue = DecodeData(rdr);
                                rdr.ReadCloseTag(0); // preValue
                                if (!rdr.PeekForClose())
                                {
                                    tagNum = rdr.PeekAtTagNumber();
                                }
                            }
                            // Checking tagNum again, instead of using else, lets a pre value be
                            // followed by a post value in the same pass.
                            if (tagNum == 1)
                            {
                                rdr.ReadOpenTag(1); // postValue
                                command.postValue = DecodeData(rdr);
                                rdr.ReadCloseTag(1);

                                if (!rdr.PeekForClose())
                                {
                                    tagNum = rdr.PeekAtTagNumber();
                                }
                            }

                            // Parameters are tried last. tagNum only reaches 2 from a fresh peek,
                            // so a section with neither pre nor post value goes straight here.
                            if (tagNum == 2)
                            {
                                rdr.ReadOpenTag(2);
                                uint size = rdr.ReadUnsignedAP();
                                // A count of 0 leaves parameters null and nbrParameters unchanged,
                                // so a message encoded with an empty array decodes with a null
                                // one.
                                if (size > 0)
                                {
                                    var parameters = new List<DataWrapper>();

                                    for (int i = 0; i < size; i++)
                                    {
                                        parameters.Add(DecodeData(rdr));
                                    }

                                    command.parameters = parameters.ToArray();
                                    command.nbrParameters = (int)size;
                                }
                                rdr.ReadCloseTag(2);
                            }
                        }
                        rdr.ReadCloseTag(1);
                        Info.CommandInfo = command;
                        break;
                    }
                case 4: //Error.
                    {
                        Error error = new Error();
                        rdr.ReadOpenTag(2);
                        error.errorStr = rdr.ReadStringAP();
                        rdr.ReadCloseTag(2);
                        Info.ErrorInfo = error;
                        break;
                    }
                case 2: //Create.
                    {
                        Create create = new Create();
                        rdr.ReadOpenTag(3);
                        create.statusEnum = new EnumWrapper(XmlEnum.Decode(rdr));
                        rdr.ReadCloseTag(3);
                        Info.CreateInfo = create;
                        break;
                    }
                case 3: // Delete.
                    {
                        Delete delete = new Delete();
                        rdr.ReadOpenTag(4);
                        delete.statusEnum = new EnumWrapper(XmlEnum.Decode(rdr));
                        rdr.ReadCloseTag(4);
                        Info.DeleteInfo = delete;
                        break;
                    }
                // Unlike write and command, this section tests for a close tag rather than an open
                // tag before looking for the optional pre and post values.
                case 5: //Subsystem.
                    Subsystem subsystem = new Subsystem();
                    rdr.ReadOpenTag(5);
                    subsystem.descriptionEnum = new EnumWrapper(XmlEnum.Decode(rdr));
                    // could be preValue and/or postValue
                    if (!rdr.PeekForClose())
                    {

                        tagNum = rdr.PeekAtTagNumber();
                        if (tagNum == 0)
                        {
                            rdr.ReadOpenTag(0); // preValue
                            subsystem.preValue = DecodeData(rdr);
                            rdr.ReadCloseTag(0); // preValue
                            if (!rdr.PeekForClose())
                            {
                                tagNum = rdr.PeekAtTagNumber();
                            }
                        }

                        // Reached either directly or after a pre value whose following peek found
                        // tag 1.
                        if (tagNum == 1)
                        {
                            rdr.ReadOpenTag(1); // postValue
                            subsystem.postValue = DecodeData(rdr);
                            rdr.ReadCloseTag(1);
                        }
                    }
                    rdr.ReadCloseTag(5);
                    Info.SubsystemInfo = subsystem;
                    break;
            }

            // After the action section, tags 6, 7 and 8 may follow in that order. Each block that
            // consumes its tag peeks again, so any subset can appear as long as the order is kept.
            tagNum = rdr.PeekAtTagNumber();
            if (tagNum == 6)
            {
                rdr.ReadOpenTag(6);    // signature
                // An existing Signature object is reused and only its two strings are overwritten,
                // so decoding into a reused message keeps that same instance.
                if (Signature == null)
                {
                    Signature = new Signature();
                }
                Signature.Name = rdr.ReadStringAP();
                Signature.Reason = rdr.ReadStringAP();
                rdr.ReadCloseTag(6);
                tagNum = rdr.PeekAtTagNumber();
            }

            if (tagNum == 7)
            {
                rdr.ReadOpenTag(7);     // annotation
                // As with the signature, an existing annotation object is reused and only its Text
                // is replaced.
                if (InitialAnnotation == null)
                {
                    InitialAnnotation = new Annotation();
                }
                InitialAnnotation.Text = rdr.ReadStringAP();
                rdr.ReadCloseTag(7);
                tagNum = rdr.PeekAtTagNumber();
            }

            if (tagNum == 8)
            {
                // catches an empty audit_msg.
                rdr.ReadAnyCS(8);
            }
        }

        /// <summary>
        /// Reverse of EncodeData. It returns a new wrapper whose d member must already exist after
        /// construction, since uniqueProp and the value fields are set on it directly.
        /// </summary>
        public DataWrapper DecodeData(BACnetReader rdr)
        {
            DataWrapper data = new DataWrapper();
            byte tagNum;

            // uniqueProp is parsed only when the next tag is an open tag numbered 0. Otherwise
            // parsing goes straight to the value section under tag 1.
            if (rdr.PeekForOpen())
            {
                tagNum = rdr.PeekAtTagNumber();

                if (tagNum == 0)// uniqueProp
                {
                    rdr.ReadOpenTag(0);
                    data.d.uniqueProp = new uniqueProp();
                    tagNum = rdr.PeekAtTagNumber();
                    switch (tagNum)
                    {
                        case 0:
                            uniquePropNumericProp np = new uniquePropNumericProp();
                            rdr.ReadOpenTag(0);

                            // Unit and precision are each optional and use the same peek chain as
                            // the action sections. Their enum numbers are stored as decimal
                            // strings in the lowercase value field, ready for ushort.Parse in
                            // EncodeData.
                            if (!rdr.PeekForClose())
                            {
                                tagNum = rdr.PeekAtTagNumber();
                                if (tagNum == 1)
                                {
                                    uniquePropNumericPropUnit unit = new uniquePropNumericPropUnit();
                                    unit.value = rdr.ReadEnumCS(1).ToString();
                                    np.unit = unit;

                                    if (!rdr.PeekForClose())
                                    {
                                        tagNum = rdr.PeekAtTagNumber();
                                    }
                                }
                                if (tagNum == 2)
                                {
                                    uniquePropNumericPropPrecision prec = new uniquePropNumericPropPrecision();
                                    prec.value = rdr.ReadEnumCS(2).ToString();
                                    np.precision = prec;
                                }
                            }

                            rdr.ReadCloseTag(0);

                            data.d.uniqueProp.Item = np;
                            break;

                        case 1:
                            uniquePropDateProp datep = new uniquePropDateProp();
                            rdr.ReadOpenTag(1);

                            // The read order must match the write order of the eight booleans in
                            // EncodeData exactly.
                            datep.displayYear = rdr.ReadBooleanAP();
                            datep.displayMonth = rdr.ReadBooleanAP();
                            datep.displayDayMonth = rdr.ReadBooleanAP();
                            datep.displayDayWeek = rdr.ReadBooleanAP();
                            datep.allowNoYear = rdr.ReadBooleanAP();
                            datep.allowNoMonth = rdr.ReadBooleanAP();
                            datep.allowNoDayMonth = rdr.ReadBooleanAP();
                            datep.allowNoDayWeek = rdr.ReadBooleanAP();

                            data.d.uniqueProp.Item = datep;

                            rdr.ReadCloseTag(1);
                            break;

                        case 2:
                            uniquePropTimeProp timep = new uniquePropTimeProp();
                            rdr.ReadOpenTag(2);

                            timep.displayHour = rdr.ReadBooleanAP();
                            timep.displayMinute = rdr.ReadBooleanAP();
                            timep.displaySecond = rdr.ReadBooleanAP();
                            timep.displayFractSecond = rdr.ReadBooleanAP();
                            timep.allowNoHour = rdr.ReadBooleanAP();
                            timep.allowNoMinute = rdr.ReadBooleanAP();
                            timep.allowNoSecond = rdr.ReadBooleanAP();
                            timep.allowNoFractSecond = rdr.ReadBooleanAP();

                            data.d.uniqueProp.Item = timep;

                            rdr.ReadCloseTag(2);
                            break;
                            case 3:
                            rdr.ReadOpenTag(3);
                            // Category kinds carry only the category string, and Item is left
                            // unset.
                            data.d.uniqueProp.category = rdr.ReadStringAP();
                            rdr.ReadCloseTag(3);
                            break;
                    }

                    rdr.ReadCloseTag(0);
                }
            }

            // The value section is always read, because EncodeData always writes one, even for
            // null data.
            rdr.ReadOpenTag(1); // value

            if (rdr.PeekForClose())
            {
                // empty string means there no tags and we have already closed.
                // once we have ensured that this is not the case then we get the
                // next tag and so on.  So we need to put in a none type.
                data.d.ValueElementName = ParmDataType.none;
            }
            else
            {
                tagNum = rdr.PeekAtTagNumber();

                // Unsigned types are stored as decimal strings, while the other numeric and
                // boolean types keep what the reader returns. EncodeData converts either form back
                // with Convert.
                switch (tagNum)
                {
                    case 1:
                        data.d.ValueElementName = ParmDataType.boolean;
                        data.d.Value = rdr.ReadBooleanCS(1);
                        break;
                    case 2:
                        data.d.ValueElementName = ParmDataType.unsignedLong;
                        data.d.Value = Convert.ToString(rdr.ReadUnsignedCS(2));
                        break;
                    case 3:
                        data.d.ValueElementName = ParmDataType.@long;
                        data.d.Value = rdr.ReadSignedCS(3);
                        break;
                    case 4:
                        data.d.ValueElementName = ParmDataType.@float;
                        data.d.Value = rdr.ReadRealCS(4);
                        break;
                    case 5:
                        data.d.ValueElementName = ParmDataType.@double;
                        data.d.Value = rdr.ReadDoubleCS(5);
                        break;
                    case 7:
                        data.d.ValueElementName = ParmDataType.@string;
                        data.d.Value = rdr.ReadStringCS(7);
                        break;
                    case 9:
                        data.d.ValueElementName = ParmDataType.@enum;
                        rdr.ReadOpenTag(9);
                        // The enum is read inside its own tag 9, matching the nesting EncodeData
                        // writes.
                        data.d.Value = XmlEnum.Decode(rdr);
                        rdr.ReadCloseTag(9);
                        break;
                    case 16:
                        data.d.ValueElementName = ParmDataType.unsignedByte;
                        data.d.Value = Convert.ToString(rdr.ReadUnsignedCS(16));
                        break;
                    case 17:
                        data.d.ValueElementName = ParmDataType.@short;
                        data.d.Value = rdr.ReadSignedCS(17);
                        break;
                    case 18:
                        data.d.ValueElementName = ParmDataType.unsignedShort;
                        data.d.Value = Convert.ToString(rdr.ReadUnsignedCS(18));
                        break;
                    case 10:
                        data.d.ValueElementName = ParmDataType.date;
                        data.d.Value = rdr.ReadStringCS(10);
                        break;
                    case 11:
                        data.d.ValueElementName = ParmDataType.time;
                        data.d.Value = rdr.ReadStringCS(11);
                        break;
                    // Case 0 restores only the type, cast from the byte EncodeData's default case
                    // wrote. Value is not set.
                    case 0:
                        byte tmpValue = (byte)rdr.ReadUnsignedCS(0);
                        data.d.ValueElementName = (ParmDataType)tmpValue;
                        break;
                }                
            }

            // Closes the value section in every case, including the empty none case.
            rdr.ReadCloseTag(1); // value

            return data;
        }
    }
}
