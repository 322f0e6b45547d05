/*
 * Translates objects between an XML form (object elements holding property elements, each with
 * data children that wrap one typed value element) and database rows. On the write path,
 * FDBCreateObject selects each object element and passes it, and then each of its descendant
 * property elements, to the procs helper. createItemValues sends one spu_AddGarvevexValue call per
 * value node and recurses into listof, array, struct and structElement nodes. On the read path,
 * the create methods turn rows of the shared myReader into object, property, data and value
 * elements, advancing the reader and returning whether a row remains. These methods share
 * m_sqlCommand, myReader, currentAttr, currentRef, level, ArrayIndex and LastMemberSequence, so
 * calls must not interleave; CloneGarvevexItems runs a clone procedure and maps its status.
 */
namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    #region Using Directives

    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using System.Diagnostics;
    using Trace = SolreTra.Garvevex.DataAccess.Trace;
    using System.Reflection;
    using System.Xml;

    using SolreTra.Garvevex.DataAccess.DataTypes;
    using SolreTra.Garvevex.DataAccess.LocalRequests;
    using SolreTra.GarvevexIII.Constants;

    #endregion

    /// <summary>
    /// Class used to wrap all sql storeprocedure calls.
    /// </summary>
    public partial class FdbStoredProcWrapper : IFdbStoredProcedures, IDisposable
    {
        #region Methods

        /// <summary>
        /// Creates the item values.
        /// </summary>
        /// <param name="xmlNode">The XML node.</param>
        /// <param name="attributeId">The attribute identifier.</param>
        /// <param name="itemId">The item identifier.</param>
        /// <param name="attr">The attribute ID (used to control hexBinary base64 enoding conversion).</param>
        /// <param name="simple">if set to <c>true</c> [simple].</param>
        /// <returns></returns>
        /// <exception cref="System.Exception">Invalid data type = " + dataType.ToString()</exception>
        private Guid createItemValues(XmlNode xmlNode, Guid attributeId, Guid itemId, int attr, bool simple)
        {
            String dataType;

            //let db layer know
            if (this.ArrayIndex != -1)
            {
                this.ArrayIndex++;
            }

            // The element name is the value's type tag, so <float>1.5</float> takes the float
            // branch below.
            dataType = xmlNode.Name;

            // The same command object serves every call, including the recursive ones below, so
            // parameters are cleared to leave only this value's parameters when addValue executes
            // it.
            m_sqlCommand.CommandText = "spu_AddGarvevexValue";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = this.sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@DescribedObjectID", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = itemId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@AttributeID", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = attributeId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@dataType", SqlDbType.Int);
            // The type tag is sent as a number through GetDataTypeId, alongside the session, the
            // owning item and the parent attribute or container Guid.
            m_sqlParameter.Value = GetDataTypeId(dataType);

            // Each case adds only the value column(s) for its type and then calls addValue, whose
            // returned Guid replaces attributeId as this method's result; containers pass that
            // Guid to their children as the parent.
            switch (dataType)
            {
                case "boolean":
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueBit", SqlDbType.Bit);
                    // Matching is case-insensitive for "true" and exact for "1"; "True" or "1"
                    // become 1, while anything else, including empty text or "yes", is stored as
                    // 0.
                    if (xmlNode.InnerText.ToLower() == "true" || xmlNode.InnerText == "1")
                    {
                        m_sqlParameter.Value = 1;
                    }
                    else
                    {
                        m_sqlParameter.Value = 0;
                    }

                    attributeId = addValue(simple);
                    break;

                case "long":
                case "unsignedByte":
                case "short":
                case "oid":
                case "unsignedShort":
                    // The text is handed over as a string and converted to Int only when addValue
                    // executes the command, so non-integer or out-of-range text fails at that
                    // point rather than here.
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueInteger", System.Data.SqlDbType.Int);
                    m_sqlParameter.Value = xmlNode.InnerText;
                    attributeId = addValue(simple);
                    break;
                case "BACoid":
                    // BACoid keeps the element text in the integer column and the id attribute in
                    // the string column; an element without an id attribute throws a
                    // NullReferenceException before any call is made.
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueInteger", System.Data.SqlDbType.Int);
                    m_sqlParameter.Value = xmlNode.InnerText;
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueString", System.Data.SqlDbType.NVarChar);
                    m_sqlParameter.Value = xmlNode.Attributes["id"].Value;
                    attributeId = addValue(simple);
                    break;
                case "float":
                case "double":
                    // float and double share the one Float column; the text is converted when the
                    // command runs.
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueFloat", SqlDbType.Float);
                    m_sqlParameter.Value = xmlNode.InnerText;
                    attributeId = addValue(simple);
                    break;
                case "bits":
                    // bits are stored as their text plus the set number taken from the optional
                    // set attribute.
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueString", SqlDbType.NVarChar);
                    m_sqlParameter.Value = xmlNode.InnerText;
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@enumSet", SqlDbType.Int);

                    if (xmlNode.Attributes["set"] != null)
                    {
                        m_sqlParameter.Value = xmlNode.Attributes["set"].Value;
                    }
                    else
                    {
                        // "-9999" marks "no set"; both read paths skip writing a set attribute
                        // when they meet this value, so a value without a set comes back without
                        // one.
                        m_sqlParameter.Value = "-9999";
                    }

                    attributeId = addValue(simple);
                    break;
                case "string":
                case "objref":
                    if (xmlNode.InnerText != null)
                    {
                        m_sqlParameter = m_sqlCommand.Parameters.Add("@valueString", SqlDbType.NVarChar);
                        m_sqlParameter.Value = xmlNode.InnerText;
                    }
                    attributeId = addValue(simple);
                    break;
                case "date":
                case "time":
                case "unsignedLong":
                    // These three stay text because an Int column (at most 2,147,483,647) cannot
                    // hold every unsignedLong, and dates and times are passed through unparsed.
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueString", SqlDbType.NVarChar);
                    m_sqlParameter.Value = xmlNode.InnerText;
                    attributeId = addValue(simple);
                    break;
                case "enum":
                    // An enum's member number goes into @enumValue and its set into @enumSet, with
                    // the same "-9999" fallback as bits.
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@enumValue", SqlDbType.Int);
                    m_sqlParameter.Value = xmlNode.InnerText;
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@enumSet", SqlDbType.Int);

                    if (xmlNode.Attributes["set"] != null)
                    {
                        m_sqlParameter.Value = xmlNode.Attributes["set"].Value;
                    }
                    else
                    {
                        m_sqlParameter.Value = "-9999";
                    }

                    attributeId = addValue(simple);
                    break;
                case "hexBinary":
                    // Only these three attribute ids keep hexBinary text as a plain string; every
                    // other hexBinary must parse as a Guid, so 32 hex digits such as
                    // 0123456789abcdef0123456789abcdef are sent as
                    // 01234567-89ab-cdef-0123-456789abcdef and anything else throws
                    // FormatException.
                    if (attr == 23
                            || attr == 38
                            || attr == 1907) // historyaspirevalue, historyaspirepathSelect, scheduleexceptions
                    {
                        m_sqlParameter = m_sqlCommand.Parameters.Add("@valueString", SqlDbType.NVarChar);
                        m_sqlParameter.Value = xmlNode.InnerText;
                    }
                    else
                    {
                        m_sqlParameter = m_sqlCommand.Parameters.Add("@valueGuid", SqlDbType.UniqueIdentifier);
                        m_sqlParameter.Value = new Guid(xmlNode.InnerText).ToString();
                    }

                    attributeId = addValue(simple);
                    break;
                // The container row is added first at the raised level, then each child element is
                // added in document order with the container's Guid as parent and simple false;
                // with no children the incoming attributeId is returned unchanged, otherwise the
                // last child's Guid.
                case "listof":
                case "array":
                    //handles group and sequences
                    this.level++;
                    Guid arrayElement = addValue(simple);
                    // ArrayIndex is switched on only after the container's own row is sent, so the
                    // container is not counted and its first child is sent with index 1.
                    if (this.ArrayIndex == -1)
                    {
                        this.ArrayIndex = 0;
                    }

                    XmlNode nFirstChild = xmlNode.FirstChild;
                    while (nFirstChild != null)
                    {
                        attributeId = createItemValues(nFirstChild, arrayElement, itemId, attr, false);
                        nFirstChild = nFirstChild.NextSibling;
                    }

                    // The level goes back down after all children so that siblings following the
                    // container are added at the outer depth.
                    this.level--;
                    break;
                case "struct":
                    //handles structs
                    level++;

                    // The struct row itself is added with the caller's simple flag before its
                    // members are walked.
                    attributeId = addValue(simple);

                    // Every member of a struct is added as non-simple, whatever the caller passed.
                    simple = false;
                    XmlNode structFirstChild = xmlNode.FirstChild;
                    while (structFirstChild != null)
                    {
                        attributeId = createItemValues(structFirstChild, attributeId, itemId, attr, simple);
                        structFirstChild = structFirstChild.NextSibling;
                    }

                    this.level--;
                    break;
                case "structElement":
                    // A structElement adds a wrapper row and then recurses into its first child
                    // only, using the wrapper's Guid as parent; any further siblings inside the
                    // wrapper are not read.
                    attributeId = this.addValue(simple);
                    attributeId = this.createItemValues(xmlNode.FirstChild, attributeId, itemId, attr, simple);
                    break;
                case "attrref":
                    // attrref stores the opposite way from BACoid: element text in the string
                    // column and the id attribute in the integer column; a missing id attribute
                    // throws.
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueString", SqlDbType.NVarChar);
                    m_sqlParameter.Value = xmlNode.InnerText;
                    m_sqlParameter = m_sqlCommand.Parameters.Add("@valueInteger", SqlDbType.Int);
                    m_sqlParameter.Value = xmlNode.Attributes["id"].Value;
                    attributeId = addValue(simple);
                    break;
                default:
                    // An unknown tag throws before addValue, so no row is written for it and the
                    // parameters added so far stay on the command until the next Clear.
                    throw new Exception("Invalid data type = " + dataType);
            }

            return attributeId;
        }

        /// <summary>
        /// Fs the DB create object.
        /// </summary>
        /// <param name="xmlInput">The XML input.</param>
        /// <param name="nValueState">State of the n value.</param>
        /// <param name="nFailedItem">The n failed item.</param>
        /// <param name="nFailedProperty">The n failed property.</param>
        /// <param name="nFailedIndex">Index of the n failed.</param>
        /// <returns></returns>
        public StatusResult FDBCreateObject(XmlNode xmlInput, int nValueState, ref string nFailedItem, ref int nFailedProperty, ref int nFailedIndex)
        {
            // The result is returned as constructed when no object elements are found, so an empty
            // input reports the StatusResult default code.
            StatusResult result = new StatusResult();

            // Verbose tracing logs the whole input XML; otherwise only an Info entry with no text
            // is written.
            if (CCTConfiguration.TraceVerbose)
            {
                Trace.WriteLine(TraceLevel.Verbose, xmlInput.OuterXml, className, "FDBCreateObject");
            }
            else
            {
                Trace.WriteLine(TraceLevel.Info, string.Empty, className, "FDBCreateObject");
            }

            xmlInput = RemoveXmlWhiteSpace(xmlInput);

            try
            {
                XmlNamespaceManager xnsm = new XmlNamespaceManager(xmlInput.OwnerDocument.NameTable);
                // The prefix is bound to the namespace of the input's first child, so that child
                // must carry the same namespace as the object elements or the selection finds
                // nothing; an input with no child throws here and is reported as UnknownError.
                xnsm.AddNamespace("jalberio", xmlInput.FirstChild.NamespaceURI);
                XmlNodeList objectNodeList;

                // Only object elements directly under the input are selected, not nested ones.
                objectNodeList = xmlInput.SelectNodes("jalberio:object", xnsm);

                foreach (XmlNode objectNode in objectNodeList)
                {
                    Guid oidItem;
                    // Each object is created by the procs helper, which also hands back the new
                    // item's Guid used below to attach its properties.
                    result.Code = this.procs.createobjectNode(objectNode, out oidItem);

                    if (result.Code != SolreTra.GarvevexIII.Constants.Status.NoError)
                    {
                        // The first object that fails stops the loop; objects created earlier in
                        // this call are left as they are, and the failing one is reported through
                        // currentRef.
                        result.FailedObject = this.currentRef;
                        break;
                    }
                    else
                    {
                        // The descendant axis picks up properties at any depth below the object,
                        // and each is attached to the object's new Guid; propertyTagNode's return
                        // value is not examined, so only an exception from it changes the result.
                        XmlNodeList propertyList = objectNode.SelectNodes("descendant::jalberio:property", xnsm);
                        foreach (XmlNode propertyNode in propertyList)
                        {
                            this.procs.propertyTagNode(propertyNode, oidItem);
                        }
                    }
                }

                if (result.Code != Status.NoError)
                {
                    Trace.WriteLine(TraceLevel.Warning, "FDBCreateObject error status = " + result.Code.ToString(), className, "FDBCreateObject");
                }
            }
            catch (Exception exc)
            {
                // Any exception, such as a bad Guid or an unknown type tag, is turned into
                // UnknownError with currentAttr and currentRef as last set by whichever code ran
                // before the failure.
                Trace.WriteLine(TraceLevel.Error, exc.ToString(), className, "FDBCreateObject");
                result.Code = SolreTra.GarvevexIII.Constants.Status.UnknownError;
                result.FailedProperty = this.currentAttr;
                result.FailedObject = this.currentRef;
                result.Note = exc.ToString();
            }

            return result;
        }

        /// <summary>
        /// Creates the object.
        /// </summary>
        /// <param name="doc">The XML document.</param>
        /// <param name="objects">The parent node of the objects.</param>
        /// <returns></returns>
        private XmlNode createObject(XmlDocument doc, XmlNode objects)
        {
            // Builds the object element from the current row without advancing the reader: column
            // 0 is the reference, column 1 the class id, and columns 2 and 3 join as the version,
            // so 3 and 1 give "3.1".
            XmlElement objectNode = doc.CreateElement("object", nsJALBERIO);
            objectNode.SetAttribute("ref", this.myReader.GetString(0));

            objectNode.SetAttribute("classid", this.myReader.GetInt32(1).ToString());
            objectNode.SetAttribute("classVersion", this.myReader.GetInt32(2).ToString() + "." + this.myReader.GetInt32(3).ToString());

            objects.AppendChild(objectNode);
            return objectNode;
        }

        /// <summary>
        /// Creates the object node.
        /// </summary>
        /// <param name="doc">The XML document.</param>
        /// <param name="objects">The parent node of the objects.</param>
        /// <returns></returns>
        private XmlNode createObjectNode(XmlDocument doc, XmlNode objects)
        {
            // Unlike createObject, the element has no namespace, the class id and version come
            // from columns 7 and 8 (the version already as text), and the reference is stored in
            // currentRef so later failures can report it.
            XmlElement objectNode = doc.CreateElement("object");
            this.currentRef = this.myReader.GetString(0);
            objectNode.SetAttribute("ref", this.currentRef);
            objectNode.SetAttribute("classid", this.myReader.GetInt32(7).ToString());
            objectNode.SetAttribute("classVersion", this.myReader.GetString(8));

            objects.AppendChild(objectNode);
            return objectNode;
        }

        /// <summary>
        /// Creates the object attributes.
        /// </summary>
        /// <param name="doc">The XML document.</param>
        /// <param name="oNode">The object node.</param>
        private bool createObjectAttributes(XmlDocument doc, XmlNode oNode)
        {
            // Reads consecutive rows of one object, assuming rows are ordered by object reference
            // and then attribute; the reference from column 0 ends the loop once a row of another
            // object appears.
            string objRef = myReader.GetString(0);
            int oldAttrId = -1;
            bool readMore;
            XmlElement propertyNode = null;

            // init the top level to teh data element
            this.level = 0;

            // The level is reset to 0 first so that nested values of each object start from the
            // top.
            do
            {
                this.currentAttr = myReader.GetInt32(1);

                // Need to drop the old underscore and create a new one if the attribute id changes
                if (oldAttrId != this.currentAttr)
                {
                    // A new property element is started only when the attribute id in column 1
                    // differs from the previous row's; rows for attributes 5, 5, 7 give property 5
                    // with two data children and property 7 with one, and a repeat of 5 after 7
                    // would start a second property 5.
                    propertyNode = doc.CreateElement("property");
                    propertyNode.SetAttribute("id", this.currentAttr.ToString());
                    oNode.AppendChild(propertyNode);
                }

                oldAttrId = this.currentAttr;

                XmlElement attributeNode = doc.CreateElement("data");
                propertyNode.AppendChild(attributeNode);

                // The value method consumes at least one row and reports whether another exists;
                // when it returns false the loop ends before column 0 is read, which would fail on
                // an exhausted reader.
                readMore = this.createObjectAttributeValue(doc, attributeNode);
            }
            while (readMore && objRef == this.myReader.GetString(0));

            // A true result means the reader already sits on the first row of the next object.
            return readMore;
        }

        /// <summary>
        /// Creates the object attribute value.
        /// </summary>
        /// <param name="doc">The XML document.</param>
        /// <param name="pNode">The parent node.</param>
        private bool createObjectAttributeValue(XmlDocument doc, XmlNode pNode)
        {
            // This reader's columns: 0 is the object reference, 1 the attribute id, 2 the type
            // name, 3 the main value as text, 4 a second text value, 6 the member sequence and 9
            // the nesting level.
            string objRef = this.myReader.GetString(0);
            bool readMore;
            string set;
            bool isNilElement = false;
            string xmlNodeType = this.myReader.GetString(2);

            // For these three attribute ids a stored string is rebuilt as hexBinary, matching how
            // createItemValues saved it as text.
            if (currentAttr == 23
                    || currentAttr == 38
                    || currentAttr == 1907) // historyaspirevalue, historyaspirepathSelect, scheduleexceptions
            {
                if (xmlNodeType.Equals("string"))
                {
                    xmlNodeType = "hexBinary";
                }
            }

            // the Prep hour operation breaks if prepHour is not cast to an unsignedByte
            if (this.currentAttr == 3652 && xmlNodeType.Equals("null"))
            {
                // A null value of this attribute is written as an empty unsignedByte marked
                // xsi:nil instead of as a null type.
                isNilElement = true;
                xmlNodeType = "unsignedByte";
            }

            // For some reason present value is a string if it is null. This hopefully is the fix.
            if (this.currentAttr == 174
                    || this.currentAttr == 123
                    || this.currentAttr == 38)
            {
                // A numeric type is resolved from the first data value of property 950 already
                // written for the same object: "1" gives float and anything else enum; property
                // 950 must therefore be emitted earlier, or the lookup yields null and throws.
                if (xmlNodeType.Equals("numeric"))
                {
                    // if the type is numeric, we need to look up the value type
                    // and set the xmlNodeType to that type
                    // object type: 9 property 950 data 10
                    XmlNamespaceManager xmlns = new XmlNamespaceManager(doc.NameTable);
                    xmlns.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
                    string isFloat = pNode.SelectSingleNode("ancestor::jalberio:object/jalberio:property[@id='950']", xmlns).FirstChild.FirstChild.InnerText;

                    if (isFloat.Equals("1"))
                    {
                        xmlNodeType = "float";
                    }
                    else
                    {
                        xmlNodeType = "enum";
                    }
                }
                else if (xmlNodeType.Equals("null"))
                {
                    // A null value becomes an xsi:nil element whose type comes from the value type
                    // id in column 3; for example "4" gives an empty float element, while an id
                    // not listed leaves the type as "null", which the default case rejects.
                    isNilElement = true;
                    switch (this.myReader.GetString(3).ToLower().Trim()) // the value type id from the value field
                    {
                        case "1":
                            xmlNodeType = "boolean";
                            break;
                        case "4":
                            xmlNodeType = "float";
                            break;
                        case "2":
                            xmlNodeType = "unsignedLong";
                            break;
                        case "3":
                            xmlNodeType = "long";
                            break;
                        case "5":
                            xmlNodeType = "double";
                            break;
                        case "16":
                            xmlNodeType = "unsignedByte";
                            break;
                        case "17":
                            xmlNodeType = "short";
                            break;
                        case "18":
                            xmlNodeType = "unsignedShort";
                            break;
                    }
                }
            }

            // The value element is named after the resolved type and appended to the data element
            // before its content is filled in.
            XmlElement attributeValue = doc.CreateElement(xmlNodeType);
            pNode.AppendChild(attributeValue);

            //append each piece.
            switch (xmlNodeType)
            {
                case "error":
                    // An error value carries only a fixed code attribute and no text.
                    attributeValue.SetAttribute("code", "429");
                    break;

                case "boolean":
                    // The stored text is lower-cased, an empty value becomes "0", and a nil value
                    // clears the text and adds xsi:nil with its namespace declaration.
                    attributeValue.InnerText = this.myReader.GetString(3).ToLower();

                    if (attributeValue.InnerText.Length == 0)
                    {
                        attributeValue.InnerText = "0";
                    }

                    if (isNilElement)
                    {
                        attributeValue.SetAttribute("xsi:nil", "1");
                        attributeValue.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                        attributeValue.InnerText = "";
                    }
                    break;
                case "unsignedLong":
                case "long":
                case "unsignedByte":
                case "short":
                case "unsignedShort":
                    // Integer types write nil as empty xsi:nil and turn a database null or empty
                    // string into "0"; oid below follows the same fallback without a nil branch.
                    if (isNilElement)
                    {
                        attributeValue.SetAttribute("xsi:nil", "1");
                        attributeValue.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                        attributeValue.InnerText = string.Empty;
                    }
                    else if (this.myReader.IsDBNull(3))
                    {
                        attributeValue.InnerText = "0";
                    }
                    else
                    {
                        string resultVal = this.myReader.GetString(3);

                        if (string.IsNullOrEmpty(resultVal))
                        {
                            attributeValue.InnerText = "0";
                        }
                        else
                        {
                            attributeValue.InnerText = resultVal;
                        }
                    }
                    break;
                case "oid":
                    if (this.myReader.IsDBNull(3))
                    {
                        attributeValue.InnerText = "0";
                    }
                    else
                    {
                        string resultVal = this.myReader.GetString(3);

                        if (string.IsNullOrEmpty(resultVal))
                        {
                            attributeValue.InnerText = "0";
                        }
                        else
                        {
                            attributeValue.InnerText = resultVal;
                        }
                    }
                    break;
                case "float":
                case "double":
                    if (isNilElement)
                    {
                        attributeValue.SetAttribute("xsi:nil", "1");
                        attributeValue.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                        attributeValue.InnerText = "";
                    }
                    else
                    {
                        // A non-nil float or double keeps the stored text as is and only replaces
                        // empty text with "0".
                        string resultVal = this.myReader.GetString(3);

                        if (string.IsNullOrEmpty(resultVal))
                        {
                            attributeValue.InnerText = "0";
                        }
                        else
                        {
                            attributeValue.InnerText = resultVal;
                        }
                    }
                    break;
                case "bits":
                    // The set attribute is written from column 3 unless it is null, empty or
                    // "-9999"; the bit text itself comes from column 4.
                    if (!this.myReader.IsDBNull(3))
                    {
                        set = myReader.GetString(3);
                        if (set != "-9999" && set != "")
                        {
                            attributeValue.SetAttribute("set", set);
                        }
                    }

                    attributeValue.InnerText = this.myReader.GetString(4);
                    break;
                case "objref":
                    attributeValue.InnerText = myReader.GetString(3);
                    break;
                case "string":
                case "date":
                case "time":
                    // A database null becomes empty text rather than an exception.
                    attributeValue.InnerText = this.myReader.IsDBNull(3) ? string.Empty : this.myReader.GetString(3);
                    break;

                case "enum":
                    // BV, MV could have the wrong ~|...|~, breaking it
                    if (!this.myReader.IsDBNull(3))
                    {
                        // When the set text contains "~|", only the part after the first "~|" is
                        // kept, so "x~|7" gives set 7; text without the marker is used whole.
                        int startingIndex = this.myReader.GetString(3).IndexOf("~|");
                        int endingIndex = this.myReader.GetString(3).Length;

                        if (startingIndex != -1)
                        {
                            set = this.myReader.GetString(3).Substring(startingIndex + 2, endingIndex - (startingIndex + 2));
                        }
                        else
                        {
                            set = this.myReader.GetString(3);
                        }

                        if (set != "-9999" && set != "")
                        {
                            attributeValue.SetAttribute("set", set);
                        }
                    }

                    //display format attribute displays a string not a enumerated(strings) type
                    if (currentAttr == 174) //display format (Analong Value Object)
                    {
                        XmlNamespaceManager xmlns = new XmlNamespaceManager(doc.NameTable);
                        xmlns.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
                        // For this attribute the set is always replaced by the first data value of
                        // property 931 in the same object, which must already be in the document.
                        set = pNode.SelectSingleNode("ancestor::jalberio:object/jalberio:property[@id='931']", xmlns).FirstChild.FirstChild.InnerText;
                        attributeValue.SetAttribute("set", set);
                    }

                    // The member text in column 4 gets the same "~|" trimming, so "y~|2" becomes
                    // "2".
                    int stx = this.myReader.GetString(4).IndexOf("~|");
                    int e = this.myReader.GetString(4).Length;
                    string eloc;

                    if (stx != -1)
                    {
                        eloc = this.myReader.GetString(4).Substring(stx + 2, e - (stx + 2));
                    }
                    else
                    {
                        eloc = this.myReader.GetString(4);
                    }

                    // Empty enum text is replaced by "0" for every attribute except 174, which may
                    // stay empty.
                    if (this.currentAttr != 174
                            && string.IsNullOrEmpty(eloc))
                    {
                        eloc = "0";
                    }

                    attributeValue.InnerText = eloc;
                    break;
                case "BACoid":
                    // BACoid takes its id attribute from column 4 and its number from column 3,
                    // with null or empty text written as "0".
                    attributeValue.SetAttribute("id", this.myReader.GetString(4));
                    string other = this.myReader.IsDBNull(3) ? string.Empty : this.myReader.GetString(3);
                    if (other == string.Empty)
                    {
                        other = "0";
                    }
                    attributeValue.InnerText = other;
                    break;
                case "hexBinary":
                    if (this.currentAttr == 23
                            || this.currentAttr == 38
                            || this.currentAttr == 1907) // historyaspirevalue, historyaspirepath, scheduleexceptions
                    {
                        // read as a string
                        if (!this.myReader.IsDBNull(3))
                        {
                            attributeValue.InnerText = myReader.GetString(3);
                        }
                    }
                    else
                    {
                        // Any other hexBinary must hold a Guid; a database null throws naming the
                        // attribute and object, and a value like
                        // 01234567-89ab-cdef-0123-456789abcdef is written as its 32 hex digits
                        // without hyphens.
                        if (this.myReader.IsDBNull(3))
                        {
                            throw new Exception($"Invalid hexbinary data type value of empty guid attribute =  {this.currentAttr} of object {objRef}");
                        }
                        else
                        {
                            attributeValue.InnerText = myReader.GetString(3).ToString().Replace("-", "");
                        }
                    }
                    break;
                case "listof":
                case "array":
                    // A container moves to the next row to look at its first element; no more
                    // rows, or a row at a lower level, means the container is empty and it returns
                    // at once.
                    int level = int.Parse(this.myReader.GetValue(9).ToString());

                    readMore = myReader.Read();
                    if (!readMore)
                    {
                        return readMore;
                    }

                    int newlevel = int.Parse(this.myReader.GetValue(9).ToString());
                    if (newlevel < level)
                    {
                        return readMore;
                    }

                    // Elements are read while rows share the first element's member sequence and
                    // the same attribute id; each recursive call consumes its own rows, so the
                    // loop checks the row it leaves behind.
                    int arrayPosition = myReader.GetInt32(6);
                    while (!this.myReader.IsDBNull(6)
                            && arrayPosition == myReader.GetInt32(6)
                            && this.currentAttr == this.myReader.GetInt32(1))
                    {
                        readMore = this.createObjectAttributeValue(doc, attributeValue);
                        if (!readMore)
                        {
                            break;
                        }
                    }
                    // Containers return directly because the recursion has already advanced the
                    // reader, skipping the shared sequence update and read at the end of the
                    // method.
                    return readMore;
                case "struct":
                    int prevMemberSequence = -1;
                    // Members must arrive with strictly rising sequence numbers at the struct's
                    // level or deeper; sequences 0, 1, 2 followed by a row with 0 or a shallower
                    // level end the struct.
                    int currentLevel_CtrlSt = myReader.GetInt32(9);

                    readMore = myReader.Read();
                    while (readMore && (myReader.GetInt32(6) > prevMemberSequence && myReader.GetInt32(9) >= currentLevel_CtrlSt))
                    {
                        // LastMemberSequence tracks the member being read so it is current even if
                        // a member's recursion stops early.
                        this.LastMemberSequence = prevMemberSequence = myReader.GetInt32(6);

                        XmlNode structElement = doc.CreateElement("structElement");
                        attributeValue.AppendChild(structElement);

                        readMore = createObjectAttributeValue(doc, structElement);
                    }
                    return readMore;
                case "attrref":
                    // attrref takes its text from column 3 and its id from column 4, mirroring how
                    // it was stored.
                    attributeValue.InnerText = myReader.GetString(3);
                    attributeValue.SetAttribute("id", myReader.GetString(4));
                    break;
                default:
                    throw new Exception("Invalid data type = " + xmlNodeType);
            }

            // After a simple value the member sequence is recorded when present, and the reader
            // moves one row on; the result of that read is what callers use to stop.
            if (!this.myReader.IsDBNull(6))
            {
                this.LastMemberSequence = this.myReader.GetInt32(6);
            }

            readMore = myReader.Read();
            return readMore;
        }

        /// <summary>
        /// Creates the object properties.
        /// </summary>
        /// <param name="doc">The XML document.</param>
        /// <param name="oNode">The object node.</param>
        private bool createObjectProperties(XmlDocument doc, XmlNode oNode)
        {
            // Works like createObjectAttributes on a reader with another column layout, where the
            // attribute id is column 4.
            String objRef = this.myReader.GetString(0);
            int oldAttrId = -1;
            bool readMore;
            XmlElement propertyNode = null;

            do
            {
                this.currentAttr = this.myReader.GetInt32(4);

                // Need to drop the old underscore and create a new one if the attribute id changes
                if (oldAttrId != this.currentAttr)
                {
                    propertyNode = doc.CreateElement("property", nsJALBERIO);
                    propertyNode.SetAttribute("id", this.currentAttr.ToString());

                    // Property 32527 is moved to the front of the object, and its column 10
                    // overwrites the object's ref attribute.
                    if (this.currentAttr == 32527)
                    {
                        oNode.PrependChild(propertyNode);
                        ((XmlElement)oNode).SetAttribute("ref", this.myReader.GetString(10));
                    }
                    else
                    {
                        oNode.AppendChild(propertyNode);
                    }
                }

                oldAttrId = this.currentAttr;

                XmlElement attributeNode = doc.CreateElement("data", nsJALBERIO);
                propertyNode.AppendChild(attributeNode);
                try
                {
                    readMore = this.createObjectPropertyValue(doc, attributeNode);
                }
                catch (Exception exc)
                {
                    // Any failure is rethrown with the attribute and object in the message; only
                    // the inner message text is kept, not the original exception.
                    throw new ApplicationException($"There is a problem with attribute {this.currentAttr.ToString()} of object {objRef}.  {exc.Message}");
                }

                // After attribute 75 is written, its text is also copied onto the object as the
                // objectid attribute.
                if (this.currentAttr == 75)
                {
                    ((XmlElement)oNode).SetAttribute("objectid", attributeNode.InnerText);
                }
            }
            while (readMore && objRef == this.myReader.GetString(0));

            return readMore;
        }

        /// <summary>
        /// Creates the object property value.
        /// </summary>
        /// <param name="doc">The XML document.</param>
        /// <param name="pNode">The parent node.</param>
        private bool createObjectPropertyValue(XmlDocument doc, XmlNode pNode)
        {
            String objRef = this.myReader.GetString(0);
            bool readMore;
            int set;
            bool isNilElement = false;
            // This reader's layout puts the type name in column 5, a boolean in 6, a double in 8,
            // an integer in 9 and text in 10, with set, member, Guid, level and sequence in the
            // named column constants, so values are read with typed getters.
            string xmlNodeType = this.myReader.GetString(5);

            if (currentAttr == 23
                    || currentAttr == 38
                    || currentAttr == 1907) // historyaspirevalue, historyaspirepathSelect, scheduleexceptions
            {
                if (xmlNodeType.Equals("string"))
                {
                    xmlNodeType = "hexBinary";
                }
            }

            // For some reason present value is a string if it is null. This hopefully is the fix.
            if (this.currentAttr == 174
                    || this.currentAttr == 123
                    || this.currentAttr == 38)
            {
                if (xmlNodeType.Equals("null"))
                {
                    isNilElement = true;
                    // The value type id is read as an integer from column 9; an id not listed
                    // leaves "null" and ends in the default exception.
                    switch (this.myReader.GetInt32(9)) // the value type id from the value field
                    {
                        case 1:
                            xmlNodeType = "boolean";
                            break;
                        case 4:
                            xmlNodeType = "float";
                            break;
                        case 2:
                            xmlNodeType = "unsignedLong";
                            break;
                        case 3:
                            xmlNodeType = "long";
                            break;
                        case 5:
                            xmlNodeType = "double";
                            break;
                        case 16:
                            xmlNodeType = "unsignedByte";
                            break;
                        case 17:
                            xmlNodeType = "short";
                            break;
                        case 18:
                            xmlNodeType = "unsignedShort";
                            break;
                    }
                }
            }

            string realXmlNodeType = xmlNodeType;

            // The BACoid attribute-reference type is written as an attrref element, while the
            // switch below still uses the original type name to pick its special handling.
            if (xmlNodeType == BACOID_ATTRIBUTE_REFERENCE)
            {
                realXmlNodeType = "attrref";
            }

            XmlElement attributeValue = doc.CreateElement(realXmlNodeType, nsJALBERIO);
            pNode.AppendChild(attributeValue);

            switch (xmlNodeType)
            {
                case "boolean":
                    if (isNilElement)
                    {
                        attributeValue.SetAttribute("xsi:nil", "1");
                        attributeValue.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                        attributeValue.InnerText = "";
                    }
                    else
                    {
                        // The boolean text is lower-cased from .NET's "True"/"False" form to
                        // "true"/"false".
                        attributeValue.InnerText = this.myReader.GetBoolean(6).ToString().ToLower();
                    }
                    break;
                case "long":
                case "unsignedByte":
                case "short":
                case "unsignedShort":
                    if (isNilElement)
                    {
                        attributeValue.SetAttribute("xsi:nil", "1");
                        attributeValue.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                        attributeValue.InnerText = "";
                    }
                    else
                    {
                        attributeValue.InnerText = this.myReader.GetInt32(9).ToString();
                    }
                    break;
                case "oid":
                    attributeValue.InnerText = this.myReader.GetInt32(9).ToString();
                    break;
                case "float":
                case "double":
                    if (isNilElement)
                    {
                        attributeValue.SetAttribute("xsi:nil", "1");
                        attributeValue.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                        attributeValue.InnerText = "";
                    }
                    else
                    {
                        // Doubles are formatted with the configured culture so the decimal
                        // separator does not depend on the thread's culture.
                        attributeValue.InnerText = this.myReader.GetDouble(8).ToString(CCTConfiguration.DefaultCulture);
                    }
                    break;
                case "bits":
                    // The set is read as an integer and written unless it is "-9999"; a null set
                    // column writes no attribute.
                    if (!this.myReader.IsDBNull(cEnumSetId))
                    {
                        set = myReader.GetInt32(cEnumSetId);

                        if (set != -9999)
                        {
                            attributeValue.SetAttribute("set", set.ToString());
                        }
                    }

                    attributeValue.InnerText = myReader.GetString(10);
                    break;
                case "unsignedLong":
                    if (isNilElement)
                    {
                        attributeValue.SetAttribute("xsi:nil", "1");
                        attributeValue.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                        attributeValue.InnerText = "";
                    }
                    else
                    {
                        if (!myReader.IsDBNull(10))
                        {
                            // A null text column leaves the element empty rather than writing "0".
                            attributeValue.InnerText = myReader.GetString(10);
                        }
                    }
                    break;
                case "string":
                case "objref":
                case "date":
                case "time":
                    if (!myReader.IsDBNull(10))
                    {
                        attributeValue.InnerText = myReader.GetString(10);
                    }
                    break;

                case "enum":
                    if (!this.myReader.IsDBNull(cEnumSetId))
                    {
                        set = myReader.GetInt32(cEnumSetId);

                        if (set != -9999)
                        {
                            attributeValue.SetAttribute("set", set.ToString());
                        }
                    }

                    // The enum element's text is the member number from the member column.
                    attributeValue.InnerText = this.myReader.GetInt32(cEnumMemberId).ToString();
                    break;
                case "BACoid":
                    attributeValue.SetAttribute("id", this.myReader.GetString(10));
                    attributeValue.InnerText = this.myReader.GetInt32(9).ToString();

                    break;
                case "hexBinary":
                    if (currentAttr == 23
                            || currentAttr == 38
                            || currentAttr == 1907) // historyaspirevalue, historyaspirepathSelect, scheduleexceptions
                    {
                        if (!this.myReader.IsDBNull(10))
                        {
                            attributeValue.InnerText = myReader.GetString(10);
                        }
                    }
                    else
                    {
                        if (this.myReader.IsDBNull(cValueGuid))
                        {
                            throw new Exception($"Invalid hexbinary data type value of empty guid attribute =  {this.currentAttr} of object {objRef}");
                        }
                        else
                        {
                            // The Guid is written without hyphens, the same form createItemValues
                            // expects when it parses hexBinary back into a Guid.
                            attributeValue.InnerText = this.myReader.GetSqlGuid(cValueGuid).ToString().Replace("-", "");
                        }
                    }
                    break;
                case "listof":
                case "array":
                    // Same container walk as in createObjectAttributeValue, using the level and
                    // member sequence column constants and attribute column 4.
                    int level = this.myReader.GetInt32(cLevel);

                    readMore = this.myReader.Read();
                    if (!readMore)
                    {
                        return readMore;
                    }

                    int newlevel = this.myReader.GetInt32(cLevel);
                    if (newlevel < level)
                    {
                        return readMore;
                    }

                    int arrayPosition = this.myReader.GetInt32(cMemberSequence);
                    while (arrayPosition == this.myReader.GetInt32(cMemberSequence)
                            && this.currentAttr == this.myReader.GetInt32(4))
                    {
                        readMore = this.createObjectPropertyValue(doc, attributeValue);
                        if (!readMore)
                        {
                            break;
                        }
                    }
                    return readMore;
                case "struct":
                    int prevMemberSequence = -1;
                    // Struct members follow the same rule as before: rising member sequence at the
                    // struct's level or deeper.
                    int currentLevel_CtrlSt = myReader.GetInt32(cLevel);

                    readMore = myReader.Read();
                    while (readMore && (myReader.GetInt32(cMemberSequence) > prevMemberSequence && myReader.GetInt32(cLevel) >= currentLevel_CtrlSt))
                    {
                        this.LastMemberSequence = prevMemberSequence = myReader.GetInt32(cMemberSequence);

                        XmlNode ndeNode = doc.CreateElement("structElement", nsJALBERIO);
                        attributeValue.AppendChild(ndeNode);

                        readMore = this.createObjectPropertyValue(doc, ndeNode);
                    }
                    return readMore;
                case "attrref":
                    attributeValue.InnerText = myReader.GetString(10);
                    attributeValue.SetAttribute("id", myReader.GetInt32(9).ToString());
                    break;
                case BACOID_ATTRIBUTE_REFERENCE:
                    // Special handling for the B:A OID
                    string val = myReader.GetString(10);
                    string[] fields = val.Split('.');
                    if (fields.Length == 4)
                    {
                        attributeValue.SetAttribute("id", fields[0]);

                        if (!string.IsNullOrEmpty(fields[3]))
                        {
                            attributeValue.SetAttribute("devBACoid", fields[3]);
                        }

                        if (!string.IsNullOrEmpty(fields[2]))
                        {
                            attributeValue.SetAttribute("addr", fields[2]);
                        }

                        attributeValue.SetAttribute("BACoid", fields[1]);
                    }
                    else
                    {
                        // Any other number of parts is logged as an error and a fixed placeholder
                        // text with the ObjectName attribute id is written instead of failing.
                        Trace.WriteLine(TraceLevel.Error, string.Format("BACoid Attribute Reference was not in an expected format: {0}", val), className, "createObjectPropertyValue");
                        attributeValue.InnerText = "8-1"; // Setting as this value should be safe;
                        attributeValue.SetAttribute("id", ClassAttr.ObjectName.ToString());
                    }
                    break;
                default:
                    throw new Exception("Invalid data type = " + xmlNodeType);
            }
            // Unlike the attribute reader, the sequence column is read without a null check before
            // advancing to the next row.
            this.LastMemberSequence = this.myReader.GetInt32(cMemberSequence);
            readMore = myReader.Read();
            return readMore;
        }

        /// <summary>
        /// This function is used to copy objects from one part of the database to another.
        /// </summary>
        /// <param name="sReference">Source Reference in a string Guid format.</param>
        /// <param name="dReference">Destination Reference in a string Guid format.</param>
        /// <param name="type">Type of cloning to do</param>
        /// <param name="data">Extra data the type need</param>
        /// <returns>eStatus code</returns>
        private StatusResult CloneGarvevexItems(string sReference, string dReference, CloneType type, string data)
        {
            // The result starts as NoError and is overwritten by the procedure's status;
            // exceptions are not caught here and reach the caller after the finally block runs.
            StatusResult result = new StatusResult(Status.NoError);

            // The start time is taken only under verbose tracing, since the elapsed time is used
            // only for that trace.
            long startTime = long.MaxValue;

            if (CCTConfiguration.TraceVerbose)
            {
                startTime = PerformanceTimer.CurrentTicks;
            }


            try
            {
                m_sqlCommand.CommandText = "spu_CloneGarvevexItems";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();
                m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = this.sessionId;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@sItemId", System.Data.SqlDbType.UniqueIdentifier);
                // Both references must be valid Guid strings; a malformed one throws
                // FormatException before the procedure is run.
                m_sqlParameter.Value = new Guid(sReference);
                m_sqlParameter = m_sqlCommand.Parameters.Add("@dItemId", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(dReference);
                m_sqlParameter = m_sqlCommand.Parameters.Add("@type", System.Data.SqlDbType.Int);
                m_sqlParameter.Value = (Int32)type;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@data", System.Data.SqlDbType.NVarChar);
                m_sqlParameter.Value = data;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@status", SqlDbType.Int);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@rootItemId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;
                // The scalar result and the @rootItemId output are not read; only @status is used.
                m_sqlCommand.ExecuteScalar();

                // @status is cast to int, then ushort, then Status, so a null status from the
                // procedure makes the cast throw.
                result.Code = (Status)(ushort)(int)m_sqlCommand.Parameters["@status"].Value;
            }
            finally
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    // The elapsed figure is printed with "######.#", so 12.34 appears as "12.3"
                    // together with the inputs and the final status code.
                    Double elapsedTime = PerformanceTimer.ComputeTickDelta(startTime, PerformanceTimer.CurrentTicks) / 1000d;
                    Trace.WriteLine(TraceLevel.Verbose, String.Format("Completed in: {0} ms\n\tIn:  SrcItem={1} DestParent={2} Type={3}\tAdd={4}\n\tOut:  {5}", elapsedTime.ToString("######.#"), sReference, dReference, type, data, result.Code), className, MethodBase.GetCurrentMethod().Name);
                }
            }

            return result;
        }

        #endregion
    }
}
