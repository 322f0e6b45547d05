/*
 * Turns an XML write request into rows of an in-memory tblValue table and sends them to SQL Server
 * in one adapter update. It also wraps stored procedures that find or create items, open sessions,
 * add facilities and read objects back into XML. WritePropertyMultiple drives the write: it strips
 * whitespace, opens a transaction unless one is already active, and builds the table. It then
 * walks every object and property node through WritePropertyTagNode, WritedataTagNode and the
 * recursive WriteDataSetItemValues. That recursion calls WriteAddToDataSet for each value row and
 * WriteAddToDataSetInstances to copy the row to listed instances. These methods share instance
 * fields rather than parameters: WriteDataRow is the row being filled, ArrayIndex and level place
 * it in nested arrays and structs, and currentAttr and currentRef name the failing property and
 * object in the result.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.GarvevexIII.Constants;


namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests {
	public partial class FdbStoredProcWrapper :
    IFdbStoredProcedures, IDisposable {

        //-------------------------Write Functions---------------------------

        #region Write Related Functions
        //Following are the functions used in Write and Create (ie. updating
        //and inserting values or objects into the database).

        /// <summary>
        /// Writes new data values to Garvevex objects.
        /// </summary>
        /// <param name="xmlInput">xml that defines the property and object properties</param>
        /// <returns>number of written objects</returns>
        public StatusResult WritePropertyMultiple(XmlNode xmlInput)
        {
            Guid gItemId;
            StatusResult _return = new StatusResult();
            // Both stay at Int64.MaxValue unless verbose tracing is on; only then are they set to
            // real start ticks for the timing line written in the finally block.
            long proptime = Int64.MaxValue;
            long valuetime = Int64.MaxValue;

            if (CCTConfiguration.TraceVerbose)
            {
                Trace.WriteLine(TraceLevel.Verbose, "In:\n" + xmlInput.OuterXml, className, "WritePropertyMultiple");

                proptime = PerformanceTimer.CurrentTicks;
            }
            // Reparsing without insignificant whitespace makes FirstChild and NextSibling land on
            // elements, which WritePropertyTagNode and the struct and array walks rely on; the
            // returned node belongs to a new document.
            xmlInput = RemoveXmlWhiteSpace(xmlInput);
            SqlTransaction transaction = null;
            try
            {
                // Without a caller's transaction, the delete and the insert below share one of
                // their own, so a failure in between brings the deleted values back.
                transaction = HasTransaction ? null : FDBBeginTransaction();
                FDBSetTransaction(transaction);

                XmlNamespaceManager Jns = new XmlNamespaceManager(xmlInput.OwnerDocument.NameTable);
                // The prefix is bound to the namespace of the root element, so object and property
                // nodes are found only when they share that namespace.
                Jns.AddNamespace("jalberio", xmlInput.NamespaceURI);

                // The // axis finds object nodes at any depth below the root, not only direct
                // children.
                XmlNodeList ObjectNodes = xmlInput.SelectNodes("//jalberio:object", Jns);

                if (ObjectNodes != null)
                {


                    // The table must exist before any property is walked, because
                    // WriteAddToDataSet adds rows to WriteDataSet.
                    createWriteDataSet();
                    // This call runs before any row is built and receives the whole request XML,
                    // not one object at a time.
                    procs.FDBGetAttributesAndDelete(xmlInput.OuterXml, true);

                    foreach (XmlNode node in ObjectNodes)
                    {
                        // A missing ref attribute, or one that is not GUID text, throws here and
                        // fails the whole request.
                        gItemId = new Guid(node.Attributes["ref"].Value);
                        if (node.Attributes["classid"] != null)
                        {
                            // currentClassId is -1 when the object carries no classid; a
                            // non-numeric classid makes int.Parse throw.
                            currentClassId = int.Parse(node.Attributes["classid"].Value);
                        }
                        else
                        {
                            currentClassId = -1;
                        }
                        // descendant:: picks up property elements at any depth below the object.
                        XmlNodeList propertyNodes = node.SelectNodes("descendant::jalberio:property",
                                                                     Jns);
                        foreach (XmlNode propNode in propertyNodes)
                        {
                            WritePropertyTagNode(propNode, gItemId);
                        }
                    }

                    if (CCTConfiguration.TraceVerbose)
                    {
                        // Marks the end of row building, so the second figure in the trace covers
                        // only the parameter setup and the adapter update.
                        valuetime = PerformanceTimer.CurrentTicks;
                    }

                    WriteDataSetParms();
                    // New rows reach the database only here, in one Update of tblValue; until then
                    // every value lives only in WriteDataSet, so an exception while building rows
                    // inserts nothing.
                    DataAdapter.Update(WriteDataSet, "tblValue");
                    // Only a transaction opened by this call is committed; a caller's transaction
                    // is left for the caller to finish.
                    if (transaction != null)
                    {
                        FDBCommitTransaction(transaction);
                    }


                }
            }

            catch (Exception Exc)
            {
                Trace.WriteLine(TraceLevel.Error, Exc.ToString(), className, "WritePropertyMultiple");
                // Every exception, including value parse errors and unknown element names, becomes
                // WRITEFAILED instead of being rethrown; currentAttr names the property being
                // handled, while currentRef is not assigned in this method.
                _return.Code = Status.WRITEFAILED;
                _return.FailedProperty = currentAttr;
                _return.FailedObject = currentRef;
                _return.Note = Exc.ToString();


            }
            finally
            {
                // Clearing the shared list and cache keeps instance copies and attribute lookups
                // from carrying into the next request.
                InstanceGuidList = null;
                
                SqlAttributeCache.Clear();
                ((FdbStoredProcWrapper)procs).MyReader.Close();
                //without the close above the next line will throw:
                //"There is already an open DataReader associated with this Command which must be closed first."
                ((FdbStoredProcWrapper)procs).M_sqlCommand.CommandType = CommandType.StoredProcedure;
                // A transaction of this call that is still open (Connection is null once it is
                // committed or ended) is rolled back after the reader is closed.
                if (transaction != null && transaction.Connection != null)
                {
                    FDBRollbackTransaction(transaction);
                }
                double proptimec = PerformanceTimer.ComputeTickDelta(proptime, PerformanceTimer.CurrentTicks) / 1000.00;
                double valuetimec = PerformanceTimer.ComputeTickDelta(valuetime, PerformanceTimer.CurrentTicks) / 1000.00;
                // Because it sits in the finally block, this trace line is written after every
                // call, on success and on failure.
                Trace.WriteLine(TraceLevel.Verbose, string.Format("Completed in: {0} ms (Delete: (see above) Insert: {1} ms).",
                                                                    proptimec.ToString("######.#"),
                                                                    valuetimec.ToString("######.#")),
                                className, "WritePropertyMultiple");

            }

            // The result carries failure details only when the catch block ran.
            return _return;
        }

        /// <summary>
        ///  writes the specific property node to the cache or the table
        ///  </summary>
        /// <param name="xmlNode">XmlNode defining the property to write, must include the value</param>
        /// <param name="gItemId">Guid of the item (DataItem.item_id) to write the property to</param>
        void WritePropertyTagNode(XmlNode xmlNode, Guid gItemId) {
            // Resetting ArrayIndex makes each property start outside any array, so its top-level
            // row gets ArrayIndex 0.
            ArrayIndex = -1;
		    // The numeric id is kept in currentAttr so that a failure can report which property
		    // was being written.
		    currentAttr = int.Parse(xmlNode.Attributes.GetNamedItem("id").Value.Trim());
            // get the attribute from the cache 
            SqlAttributeCache sqlAttributeCache = SqlAttributeCache.Next(gItemId, currentAttr);
            // A property the cache does not know aborts the whole request through the exception
            // below.
            if(sqlAttributeCache!= null){
			    // A property that is neither archivable nor configurable is skipped without adding
			    // any row.
			    if(sqlAttributeCache.Archivable || sqlAttributeCache.Configurable) {
                    //A property, for example, object-reference has the attribute (<jalberio:Eventprioritites trend="yyy" alarm="zzz">)
                    //as well as the actual value.  So we need to point to the actual value if it exists, if not skip it
                    WritedataTagNode(xmlNode.FirstChild.FirstChild,
                                     gItemId,
                                     sqlAttributeCache.AttributeId,
                                     currentAttr);
                }

            } else {
                throw new Exception("Attribute not found in data base " + currentAttr.ToString());
            }


        }
      
        
        #region WritedataTagNodeTypes
        /// <summary>
        /// Creates the xmlNode value information in a data object and then writes it to the database.
        /// </summary>
        /// <param name="xmlNode">node of the specific value to write unknown type will be found here</param>
        /// <param name="itemId">item (DataItem.item_id) to write the attribute to</param>
        /// <param name="attributeId">attribute (AttributeDefinition.Attribute_id) to write</param>
        /// <param name="attributeNumber">external attribute number from Core.asn from the request</param>
        void WritedataTagNode(XmlNode xmlNode, Guid itemId, 
                            Guid attributeId, int attributeNumber) {
            // currentAttr is passed on rather than attributeNumber; when called from
            // WritePropertyTagNode both hold the same id.
            ArrayIndex = -1;

            // simple is true, so the top-level row uses attributeId as given instead of looking
            // the next one up in the cache.
            WriteDataSetItemValues(xmlNode, attributeId, itemId, currentAttr, true);
        }
        

        /// <summary>
        /// Sets the data from one xmlNode to the property of the Data Attribute Grid.
        /// </summary>
        /// <param name="xmlNode">XmlNode needed to get the values</param>
        /// <param name="attributeId">attributes id from the sp_getDataItems</param>
        /// <param name="itemId">items Id from the sp_getDataItems</param>
        /// <param name="simple">Tells it if the values are simple</param>
        Guid WriteDataSetItemValues(XmlNode xmlNode, Guid attributeId, Guid itemId, int attr, Boolean simple) {
            String nodeType = xmlNode.Name;
            // The element name selects both the case below and the type id that WriteAddToDataSet
            // stores in swDataTypeId.
            int datatype = GetDataTypeId(nodeType);
            // ArrayIndex counts elements only after an array has set it to 0, and structElement
            // wrappers are not counted, so their single child is counted instead. Example: an
            // array of three longs gives ArrayIndex 0 for the array row and 1, 2 and 3 for the
            // elements.
            if(nodeType != "structElement") {
                if(ArrayIndex != -1) {
                    ArrayIndex++;
                }
            }
            
            switch (nodeType) {
                case "boolean":
                    // Each case first adds the row that WriteDataRow then points at, fills its
                    // value columns, and only then calls WriteAddToDataSetInstances, which copies
                    // whatever WriteDataRow holds at that moment.
                    attributeId = WriteAddToDataSet(itemId, attributeId, datatype, simple);    
                    // An empty value writes no ValueBit; instead the type id goes into
                    // ValueInteger and swDataTypeId is set to 0, overwriting the type
                    // WriteAddToDataSet stored. The same empty-value form recurs in other cases.
                    if(xmlNode.InnerText.Equals(String.Empty))
                    {
						WriteDataRow["ValueInteger"] = GetDataTypeId(nodeType).ToString();
                        WriteDataRow["swDataTypeId"] = 0;
                    }
                    else if ((xmlNode.InnerText.ToLower() == "true") || (xmlNode.InnerText == "1"))
                    {
                        WriteDataRow["ValueBit"] = true;
                    }
                    else {
                        WriteDataRow["ValueBit"] = false;
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "long" :
                case "short" :
                case "oid" :
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);

                    // NaN and empty text both take the empty-value form; any other text must fit
                    // in Int32, or int.Parse throws and the write fails.
                    if(xmlNode.InnerText.Equals("NaN") || xmlNode.InnerText.Equals(String.Empty)){
                        WriteDataRow["ValueInteger"] = GetDataTypeId(nodeType).ToString();					
                        WriteDataRow["swDataTypeId"] = 0;
                    }else{
                        WriteDataRow["ValueInteger"] = int.Parse(xmlNode.InnerText);
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "unsignedByte" :
                case "unsignedShort" :
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);

                    // These unsigned types also go through int.Parse into the Int32 ValueInteger
                    // column, with the same empty-value form as above.
                    if(xmlNode.InnerText.Equals("NaN") || xmlNode.InnerText.Equals(String.Empty)){
                        WriteDataRow["ValueInteger"] = GetDataTypeId(nodeType).ToString();					
                        WriteDataRow["swDataTypeId"] = 0;
                    }else{
                        WriteDataRow["ValueInteger"] = int.Parse(xmlNode.InnerText);
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "BACoid" :
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);
                    // There is no empty-value form here: empty or non-numeric text throws, and the
                    // id attribute must be present.
                    WriteDataRow["ValueInteger"] = int.Parse(xmlNode.InnerText);
                    WriteDataRow["ValueString"] = xmlNode.Attributes["id"].Value;
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "float" :
                case "double" :
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);

                    if(xmlNode.InnerText.Equals(String.Empty))
                    {
                        WriteDataRow["ValueInteger"] = GetDataTypeId(nodeType).ToString();
                        WriteDataRow["swDataTypeId"] = 0;
                    }
                    else
                    {
                        // Both float and double are parsed with float.Parse and the configured
                        // culture to match the Single ValueFloat column, so a double is rounded to
                        // single precision.
                        WriteDataRow["ValueFloat"] = float.Parse((xmlNode.InnerText),CCTConfiguration.DefaultCulture);
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "bits":
                    attributeId = WriteAddToDataSet(itemId, attributeId, datatype, simple);
                    // valueString differs in case from the column name; DataRow lookup by name
                    // falls back to a case-insensitive match, so this still fills ValueString.
                    WriteDataRow["valueString"] = xmlNode.InnerText;

                    // EnumSetId is never left null for bits: without a set attribute it gets
                    // -9999.
                    if(xmlNode.Attributes["set"] != null){
                        WriteDataRow["EnumSetId"] = int.Parse(xmlNode.Attributes["set"].Value);
                    } else {
                        WriteDataRow["EnumSetId"] = -9999;
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "objref" :
                case "string" :
                // Dates and times are kept as text in ValueString; ValueDateTime stays null.
                case "date"   :
                case "time"   :
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);
                    if(xmlNode.InnerText != null){
                        WriteDataRow["ValueString"] = xmlNode.InnerText;
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "unsignedLong" :
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);
                    // unsignedLong text is stored as a string rather than parsed, so values beyond
                    // the Int32 range of ValueInteger are kept; empty text takes the empty-value
                    // form.
                    if(xmlNode.InnerText != null) {

                        if(xmlNode.InnerText.Equals(String.Empty))
                        {
                            WriteDataRow["ValueInteger"] = GetDataTypeId(nodeType).ToString();
                            WriteDataRow["swDataTypeId"] = 0;
                        }
                        else
                        {
                            WriteDataRow["ValueString"] = xmlNode.InnerText;
                        }

                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "enum":
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);

                    // Empty text stores a fixed member id instead of parsing, and swDataTypeId is
                    // left as WriteAddToDataSet set it.
                    if(xmlNode.InnerText == String.Empty )
                    {
                        WriteDataRow["EnumMemberId"] = "65532";
                    }
                    else
                    {
                        WriteDataRow["EnumMemberId"] = int.Parse(xmlNode.InnerText);
                    }
   
                    if(xmlNode.Attributes["set"] != null){
                        WriteDataRow["EnumSetId"] = int.Parse(xmlNode.Attributes["set"].Value);
                    } else {
                        WriteDataRow["EnumSetId"] = -9999;
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;
                case "hexBinary":
                    // For these three attribute numbers the hex text is stored as a string under
                    // data type 29; any other hexBinary must be GUID text and goes to ValueGUID,
                    // otherwise new Guid throws.
                    if(attr == 23 ||
                        attr == 38 ||
                        attr == 1907){

                        attributeId = WriteAddToDataSet(itemId,attributeId, 29, simple);
                        if(xmlNode.InnerText != null) {
                            WriteDataRow["ValueString"] = xmlNode.InnerText;
                        }

                    }else{
                        attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);
                        WriteDataRow["ValueGUID"] = new Guid(xmlNode.InnerText).ToString();
                    }
                    WriteAddToDataSetInstances(itemId);
                    break;

                case "listof" :
                case "array" :
                    // level is raised for the whole container and restored in finally, so an
                    // exception deeper in the walk still leaves it balanced; the container row and
                    // its scalar children share the raised level.
                    level++;
                    try {
                    // The array's own row is added first, and the attribute id it resolves is
                    // handed to every element as its starting point.
                    Guid structItemGuid = WriteAddToDataSet(itemId,attributeId, datatype,simple);
                    WriteAddToDataSetInstances(itemId);

                    // Only an outermost array resets ArrayIndex to 0; a nested array takes the
                    // next index and its elements keep counting from there.
                    if(ArrayIndex == -1)
                    {
                        ArrayIndex = 0;  // this is an array not a struct
                    }

                    XmlNode childNode = xmlNode.FirstChild;
                    while (childNode != null)
                    {
                        // Each element starts from structItemGuid with simple false, so
                        // WriteAddToDataSet looks its attribute up from the array's id; the value
                        // returned by the last element becomes this call's result.
                        attributeId = WriteDataSetItemValues(childNode, structItemGuid, itemId, attr, false);
                        childNode = childNode.NextSibling;
                    }
                    } finally {
                    level--;
                    }

                    break;

                case "struct" :
                    level++;
                    try {
                    // The struct's own row uses the incoming simple flag; simple is cleared only
                    // afterwards, for the members.
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);
                    WriteAddToDataSetInstances(itemId);
                    simple = false;

                    XmlNode child = xmlNode.FirstChild;
                    while (child != null)
                    {
                        // Members are chained: each lookup starts from the id the previous member
                        // returned, so the order of members in the XML decides which attribute
                        // each value gets.
                        attributeId = WriteDataSetItemValues(child, attributeId, itemId, attr, simple);
                        child = child.NextSibling;
                    }
                    } finally {
                    level--;
                    }

                    break;
                #region structElement
                case "structElement":
                    // A structElement adds no row of its own and passes through to its first
                    // child; further children of the wrapper are not visited.
                    attributeId = WriteDataSetItemValues(xmlNode.FirstChild, attributeId, itemId, attr, simple);
                    
                    break;
                #endregion
                case "attrref":
                    attributeId = WriteAddToDataSet(itemId,attributeId, datatype, simple);
                    WriteDataRow["ValueString"] = xmlNode.InnerText;
                    // attrref keeps the text in ValueString and the numeric id attribute in
                    // ValueInteger; a missing id attribute throws.
                    WriteDataRow["ValueInteger"] = int.Parse(xmlNode.Attributes["id"].Value);
                    WriteAddToDataSetInstances(itemId);
                    break;
                default :
                    // An element name not listed above aborts the whole write, and
                    // WritePropertyMultiple reports it as WRITEFAILED.
                    throw new Exception("Invalid data type = " + nodeType);

            }
            // Struct and array walks chain on this returned id.
            return attributeId;
        }

        #endregion

        /// <summary>
        /// OuterXml serialises the node alone, so the new document's first child is that same
        /// element, now owned by a separate document with insignificant whitespace dropped.
        /// </summary>
        XmlNode RemoveXmlWhiteSpace(XmlNode xmlInput)
        {
            //Removes the white space from the incoming xml

            XmlDocument myXmlDocument = new XmlDocument();
            myXmlDocument.PreserveWhitespace = false;
            myXmlDocument.LoadXml(xmlInput.OuterXml);
            return myXmlDocument.FirstChild;
        }

        /// <summary>
        /// Builds the unbound tblValue table whose column names and types the row-filling methods
        /// depend on; every write puts a fresh SqlDataAdapter on procs and replaces the previous
        /// table.
        /// </summary>
        void createWriteDataSet() {
            ((FdbStoredProcWrapper)procs).DataAdapter = new SqlDataAdapter();

            WriteDataTable = new DataTable("tblValue");
            DataColumn myDataColumn = new DataColumn();

            myDataColumn.DataType = System.Type.GetType("System.Guid");
            myDataColumn.ColumnName = "ValueId";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Guid");
            myDataColumn.ColumnName = "DescribedObjectId";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            // Char columns hold the single-letter codes WriteAddToDataSet writes, such as 'I' and
            // 'N'.
            myDataColumn.DataType = System.Type.GetType("System.Char");
            myDataColumn.ColumnName = "DescribedObjectTypeId";
            myDataColumn.ReadOnly = false;
            myDataColumn.Unique = false;
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Guid");
            myDataColumn.ColumnName = "AttributeId";
            myDataColumn.ReadOnly = false;
            myDataColumn.Unique = false;
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Boolean");
            myDataColumn.ColumnName = "ValueBit";
            myDataColumn.ReadOnly = false;
            myDataColumn.Unique = false;
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.DateTime");
            myDataColumn.ColumnName = "ValueDateTime";
            myDataColumn.ReadOnly = false;
            myDataColumn.Unique = false;
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Single");
            myDataColumn.ColumnName = "ValueFloat";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Guid");
            myDataColumn.ColumnName = "ValueGUID";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Int32");
            myDataColumn.ColumnName = "ValueInteger";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.String");
            myDataColumn.ColumnName = "ValueString";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Guid");
            myDataColumn.ColumnName = "ValueStringTCid";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Int32");
            myDataColumn.ColumnName = "EnumSetId";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Int32");
            myDataColumn.ColumnName = "EnumMemberId";
            WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Int32");
            myDataColumn.ColumnName = "swDataTypeId";
            WriteDataTable.Columns.Add(myDataColumn);


			myDataColumn = new DataColumn();
			myDataColumn.DataType = System.Type.GetType("System.Int32");
			// ArrayIndex and LevelIndex record a value's position inside nested arrays and
			// structs.
			myDataColumn.ColumnName = "ArrayIndex";
			WriteDataTable.Columns.Add(myDataColumn);

			myDataColumn = new DataColumn();
			myDataColumn.DataType = System.Type.GetType("System.Int32");
			myDataColumn.ColumnName = "LevelIndex";
			WriteDataTable.Columns.Add(myDataColumn);

            myDataColumn = new DataColumn();
            myDataColumn.DataType = System.Type.GetType("System.Char");
            myDataColumn.ColumnName = "SystemOfUnits";
            WriteDataTable.Columns.Add(myDataColumn);

            // The table is later reached both as WriteDataTable and as WriteDataSet.Tables[0], and
            // its name tblValue is the source table passed to the adapter update.
            WriteDataSet = new DataSet();
            WriteDataSet.Tables.Add(WriteDataTable);


        }

        /// <summary>
        /// Creates a new DataRow with the value information needed to be Written.
        /// </summary>
        /// <param name="itemId">The item Id from the SP_getDataItems</param>
        /// <param name="attributeId">attributes id from the sp_getDataItems</param>
        /// <param name="datatype">Needed to know the Garvevex Data type</param>
        /// <param name="simple">Tells if it is a simple property or not (ex. a property of a struct)</param>
        /// <returns></returns>
        Guid WriteAddToDataSet(Guid itemId, Guid attributeId, int datatype, Boolean simple) {

            // Only members of structs and arrays resolve their attribute through the cache; in
            // that case the id passed in is the parent's or previous member's, not the member's
            // own.
            if (!simple) {
                SqlAttributeCache sqlAttributeCache = SqlAttributeCache.Next(itemId, attributeId);
                attributeId = sqlAttributeCache.AttributeId;
            }

            // The row is added to the table before the caller writes its value; the caller keeps
            // editing it through WriteDataRow, which is the same row object.
            WriteDataRow = WriteDataSet.Tables[0].NewRow();
            // Every column is set explicitly so nothing carries over from an earlier row, and each
            // row gets a new ValueId.
            WriteDataRow["ValueId"] = Guid.NewGuid();
            WriteDataRow["DescribedObjectId"] = itemId;
            WriteDataRow["DescribedObjectTypeId"] = 'I';
            WriteDataRow["AttributeId"] = attributeId;
            WriteDataRow["ValueBit"] = DBNull.Value;
            WriteDataRow["ValueDateTime"] = DBNull.Value;
            WriteDataRow["ValueFloat"] = DBNull.Value;
            WriteDataRow["ValueGUID"] = DBNull.Value;
            WriteDataRow["ValueInteger"] = DBNull.Value;
            WriteDataRow["ValueString"] = DBNull.Value;
            WriteDataRow["ValueStringTCid"] = DBNull.Value;
            WriteDataRow["EnumSetId"] = DBNull.Value;
            WriteDataRow["EnumMemberId"] = DBNull.Value;
			WriteDataRow["swDataTypeId"] = datatype;
            // ArrayIndex -1 means outside any array and is stored as 0.
            if (ArrayIndex == -1)
                WriteDataRow["ArrayIndex"] = 0;
            else
                WriteDataRow["ArrayIndex"] = ArrayIndex;
			WriteDataRow["LevelIndex"] = level;
            WriteDataRow["SystemOfUnits"] = 'N';
            
            WriteDataTable.Rows.Add(WriteDataRow);
            // The resolved id is returned so struct and array walks can chain the next lookup on
            // it.
            return attributeId;
        }
        //supports writing to instance read-only properties
        //Example property is State Text at Programs QI point level
        /// <summary>
        /// Adds to the dataset rows for any instance items.
        /// </summary>
        /// <param name="itemId">the item originating the update request</param>
        void WriteAddToDataSetInstances(Guid itemId) {
        //First determine if we have any items with which to work
            if (InstanceGuidList != null)
                foreach (Guid instance in InstanceGuidList) {
                    DataRow InstanceWriteDataRow;
                    InstanceWriteDataRow = WriteDataSet.Tables[0].NewRow();
                    InstanceWriteDataRow["ValueId"] = Guid.NewGuid();
                    InstanceWriteDataRow["DescribedObjectId"] = instance;
                    InstanceWriteDataRow["DescribedObjectTypeId"] = 'I';
                    // Values are read from WriteDataRow at this moment, which is why every case
                    // calls this after filling the row.
                    InstanceWriteDataRow["AttributeId"] = WriteDataRow["AttributeId"];
                    InstanceWriteDataRow["ValueBit"] = WriteDataRow["ValueBit"];
                    InstanceWriteDataRow["ValueDateTime"] = WriteDataRow["ValueDateTime"];
                    InstanceWriteDataRow["ValueFloat"] = WriteDataRow["ValueFloat"];
                    InstanceWriteDataRow["ValueGUID"] = WriteDataRow["ValueGUID"];
                    InstanceWriteDataRow["ValueInteger"] = WriteDataRow["ValueInteger"];
                    InstanceWriteDataRow["ValueString"] = WriteDataRow["ValueString"];
                    InstanceWriteDataRow["ValueStringTCid"] = WriteDataRow["ValueStringTCid"];
                    InstanceWriteDataRow["EnumSetId"] = WriteDataRow["EnumSetId"];
			        InstanceWriteDataRow["EnumMemberId"] = WriteDataRow["EnumMemberId"];
                    InstanceWriteDataRow["swDataTypeId"] = WriteDataRow["swDataTypeId"];
                    InstanceWriteDataRow["ArrayIndex"] = WriteDataRow["ArrayIndex"];
                    InstanceWriteDataRow["LevelIndex"] = WriteDataRow["LevelIndex"];
                    InstanceWriteDataRow["SystemOfUnits"] = 'N';
                    WriteDataTable.Rows.Add(InstanceWriteDataRow);
                }//loop thru Guids
        }
     
        #endregion

       
       
		//-------------------------

        #region IFdbStoredProcedures Members
        public Guid TestReferenceGuid(string reference) {
            // currentRef is kept so that a later write failure can report this reference.
            currentRef = reference;
            this.m_sqlCommand.CommandText = "spu_GarvevexFindItem";
            this.m_sqlCommand.CommandType = CommandType.StoredProcedure;
            this.m_sqlCommand.Parameters.Clear();
            this.m_sqlParameter = this.m_sqlCommand.Parameters.Add("@sessionId",SqlDbType.UniqueIdentifier);
            this.m_sqlParameter.Value = this.sessionId;
            this.m_sqlParameter = this.m_sqlCommand.Parameters.Add("@reference",SqlDbType.NVarChar);
            this.m_sqlParameter.Value = this.currentRef;
            this.m_sqlParameter = this.m_sqlCommand.Parameters.Add("@itemId",SqlDbType.UniqueIdentifier);
            this.m_sqlParameter.Direction = ParameterDirection.Output;
            // ExecuteScalar only runs the procedure; the id comes back through the @itemId output
            // parameter, and a null output makes the Guid cast throw.
            this.m_sqlCommand.ExecuteScalar();
            return (Guid)this.m_sqlParameter.Value;

        }
        public Guid createSession() {
		    // build stored procedure call
		    this.m_sqlCommand.CommandText = "spu_createSession";
		    this.m_sqlCommand.CommandType = CommandType.StoredProcedure;
		    // add the input paramter values..
		    this.m_sqlCommand.Parameters.Clear();
		    // The reader goes into the shared myReader field and is closed before returning so the
		    // command can be reused; if no row comes back, GetValue throws.
		    this.myReader = this.m_sqlCommand.ExecuteReader();
            myReader.Read();
            Guid sessId = (Guid) myReader.GetValue(0);
            myReader.Close();

		    return sessId;
	    }
	    public void createFacility(string facilityName) {
		    // build stored procedure call
		    this.m_sqlCommand.CommandText = "spu_createFacility";
		    this.m_sqlCommand.CommandType = CommandType.StoredProcedure;

		    // add the input paramter values..
		    this.m_sqlCommand.Parameters.Clear();
		    this.m_sqlParameter = this.m_sqlCommand.Parameters.Add("@FacilityName", SqlDbType.NVarChar);
		    this.m_sqlParameter.Value = facilityName;
		    // ExecuteScalar is used only to run the procedure; its result is discarded.
		    this.m_sqlCommand.ExecuteScalar();
	    }
        Status IFdbStoredProcedures.createobjectNode(XmlNode xmlNode, out Guid gItemId) {
            char[] delimiterChars = {'.'};
		    gItemId = Guid.Empty;
		    Status _return = Status.GOOD;

            // ref, classid and classVersion are all read before the empty-ref check, so each
            // attribute must be present even when ref is empty.
            currentRef = xmlNode.Attributes["ref"].Value;
		    int iClassId = int.Parse(xmlNode.Attributes["classid"].Value);
            string classVersion = xmlNode.Attributes["classVersion"].Value;
            // Split with a count of 2 yields at most two parts: "2.5" gives major 2 and minor 5,
            // while "2.5.1" leaves "5.1" as the minor part, which int.Parse rejects, and a version
            // without a dot has no second part.
            string [] versionArray = classVersion.Split(delimiterChars, 2);

		    // we need a reference for key off of...
		    if ("" == currentRef) {
			    gItemId = Guid.Empty;
			    return Status.BADREFERENCE;
		    }
		    // build stored procedure call
		    m_sqlCommand.CommandText = "spu_GarvevexFindItem";
		    m_sqlCommand.CommandType = CommandType.StoredProcedure;
		    // add input parameters
		    m_sqlCommand.Parameters.Clear();
		    m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId",SqlDbType.UniqueIdentifier);
		    m_sqlParameter.Value = sessionId;
		    m_sqlParameter = m_sqlCommand.Parameters.Add("@reference",SqlDbType.NVarChar);
		    m_sqlParameter.Value = currentRef;
		    // add  output parameter
		    m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId",SqlDbType.UniqueIdentifier);
		    m_sqlParameter.Direction = ParameterDirection.Output;
		    // add return status parameter
		    m_sqlParameter = m_sqlCommand.Parameters.Add("@RETURN_VALUE",SqlDbType.Int);
		    m_sqlParameter.Direction = ParameterDirection.ReturnValue;
		    // execute the stored procedure...
		    
		    m_sqlCommand.ExecuteScalar();
		    // If the proc returned an error, leave
		    if (0 != (int)(m_sqlCommand.Parameters["@RETURN_VALUE"].Value)) {
			    _return = Status.SQLFAILED;
			    return _return;
		    }
		    gItemId = (Guid) m_sqlCommand.Parameters["@itemId"].Value;

		    // if result != Guid.Empty then the object is already there
		    if (Guid.Empty == gItemId) {
			    // build stored procedure call
			    this.m_sqlCommand.CommandText = "spu_GarvevexCreateItem";
			    this.m_sqlCommand.CommandType = CommandType.StoredProcedure;
			    // add input parameters
			    this.m_sqlCommand.Parameters.Clear();
			    m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId",SqlDbType.UniqueIdentifier);
			    m_sqlParameter.Value = sessionId;
			    m_sqlParameter = m_sqlCommand.Parameters.Add("@itemDefID",SqlDbType.Int);
			    m_sqlParameter.Value = iClassId;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@majorVersion", SqlDbType.Int);
                // The version parts are parsed only here, on the create path, so a malformed
                // version fails only when a new item would be created.
                m_sqlParameter.Value = int.Parse(versionArray[0]);
                m_sqlParameter = m_sqlCommand.Parameters.Add("@minorVersion", SqlDbType.Int);
                m_sqlParameter.Value = int.Parse(versionArray[1]);
			    m_sqlParameter = m_sqlCommand.Parameters.Add("@name",SqlDbType.NVarChar);
			    m_sqlParameter.Value = currentRef;
			    // add  output parameter
			    m_sqlParameter = m_sqlCommand.Parameters.Add("@itemID",SqlDbType.UniqueIdentifier);
			    m_sqlParameter.Direction = ParameterDirection.Output;
			    // add return status parameter
			    m_sqlParameter = m_sqlCommand.Parameters.Add("@RETURN_VALUE",SqlDbType.Int);
			    m_sqlParameter.Direction = ParameterDirection.ReturnValue;
			    // execute the stored procedure...
			    
			    m_sqlCommand.ExecuteScalar();
			    // If the proc returned an error, leave
			    if (0 != (int)m_sqlCommand.Parameters["@RETURN_VALUE"].Value) {
				    _return = Status.SQLFAILED;
				    return _return;
			    }
			    gItemId = (Guid) m_sqlCommand.Parameters["@itemID"].Value;

			    // if result != Guid.Empty then the object was inserted... 
			    // possible reasons for failure are non-existent primary key
			    // non-existent class, and database error
			    if (Guid.Empty == gItemId) {
				    // An empty id after creation is reported as INVALIDREFERENCE.
				    _return = Status.INVALIDREFERENCE;
			    }
		    }else{
			    // An existing item is not created again: the call returns INVALIDREFERENCE while
			    // gItemId holds the found id.
			    _return = Status.INVALIDREFERENCE;
		    }
		    return _return;
	    }

	    /// <summary>
	    /// CommandType is not set here, so the procedure runs with whatever type the shared command
	    /// last had.
	    /// </summary>
	    public ushort FDBGetArchive(string strReference, XmlDocument xmlResult) {
		    // build stored procedure call
		    m_sqlCommand.CommandText = "spu_GetGarvevexObjects";
		    // add input parameters
		    m_sqlCommand.Parameters.Clear();
		    m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId",SqlDbType.UniqueIdentifier);
		    m_sqlParameter.Value = sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
            // strReference must be GUID text; new Guid throws before the query runs, outside the
            // try below.
            m_sqlParameter.Value = new Guid(strReference);

		    // ExecuteReader also sits before the try, so its errors go to the caller instead of
		    // becoming BADINPUT.
		    myReader = m_sqlCommand.ExecuteReader();

		    // create the topLevel Node with proper attributes
		    XmlNode nodeTopLevel = xmlResult.CreateElement("objects",nsJALBERIO);
		    xmlResult.AppendChild(nodeTopLevel);
		    XmlElement doc = xmlResult.DocumentElement;
			// The xsi prefix is declared on the root element of the result.
			doc.SetAttribute("xmlns:xsi","http://www.w3.org/2001/XMLSchema-instance");
            

		    // create the first object node
		    // note: creating the first object node also uses the first row
		    // of the resultset returned (not the data, just the data object info)
		    // this is so we can copy the object ID out

		    bool retValue;
		    // The first Read places the reader on the row createObject starts from; an empty
		    // result leaves only the empty objects element.
		    retValue = myReader.Read();
            try{
		    if (retValue) {
			    // Each pass adds one object node and its properties, and the loop ends when
			    // createObjectProperties reports no row left.
			    do {
				    // create the next object node
				    // returns boolean value for the "read" operation)
				    XmlNode objNode = createObject(xmlResult, nodeTopLevel);

				    // create next object property node, returns boolean for "read" operation
				    retValue = createObjectProperties(xmlResult, objNode);

				    // we may have come in with a new object so go check for it
			    } while (retValue);
		    }
            }
            catch(Exception e){
                Trace.WriteLine(TraceLevel.Error, e.ToString(), className, "FDBGetArchive");
                // Any error while building the XML returns BADINPUT; nodes already appended stay
                // in xmlResult.
                return (ushort)Status.BADINPUT;
            }finally{
                // Closing in finally frees the shared command for the next call on every path.
                myReader.Close();
            }
            return (ushort)Status.GOOD;


	    }//end FDBGetArchive

        #endregion

       
    }
}
