/*
 * Runs SQL Server stored procedures that hand out new attribute and instance ids, resolve item
 * references, read attribute values into XML, clone items and read diagram blocks split by batch.
 * Every method reuses the shared m_sqlCommand: it sets the procedure name, clears and re-adds the
 * parameters, executes, and then reads either output parameters or rows from the shared myReader
 * field. Reader rows are turned into XML by createObjectNode and createObjectAttributes, and the
 * loop goes on while createObjectAttributes returns true. The currentRef and currentAttr fields
 * are set by findObject and propertyTagNode and are quoted in the wrapped exception messages. When
 * CCTConfiguration.TraceVerbose is on, each method records ticks and writes a timing line, usually
 * from a finally block so it is logged even on failure.
 */
using System;
using SolreTra.Garvevex;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Data;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    public partial class FdbStoredProcWrapper : IFdbStoredProcedures, IDisposable
    {
        #region procedures

        /// <summary>
        /// Asks spu_GetNextAttributeIds for numberOfInputs and numberOfOutputs new attribute ids on
        /// the item parentRef. The procedure returns two comma-separated lists in output
        /// parameters, which are parsed into ushort arrays; for example "12,13,14" becomes {12, 13,
        /// 14}. An array is only replaced when its requested count is above zero, so with a count
        /// of 0 the caller's ref array is left as passed in. The method always returns 0, and
        /// failures reach the caller as exceptions.
        /// </summary>
        ushort IFdbStoredProcedures.FDBGetNextAttributeIDs(String parentRef, int numberOfInputs, int numberOfOutputs, ref ushort[] inputAttrs, ref ushort[] outputAttrs)
        {
            string[] inputAttrList, outputAttrList;
            // Stays long.MaxValue unless verbose tracing is on; the tick delta in the finally
            // block is only computed under the same flag.
            long lPref = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
            {
                lPref = PerformanceTimer.CurrentTicks;
            }

            try
            {
                m_sqlCommand.CommandText = "spu_GetNextAttributeIds";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@ItemId", SqlDbType.UniqueIdentifier);
                // new Guid throws FormatException for a string that is not a GUID, before the
                // command is run.
                m_sqlParameter.Value = new Guid(parentRef);

                m_sqlParameter = m_sqlCommand.Parameters.Add("@numberOfInputs", SqlDbType.Int);
                m_sqlParameter.Value = numberOfInputs;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@numberOfOutputs", SqlDbType.Int);
                m_sqlParameter.Value = numberOfOutputs;

                // Each output list is capped at 4000 characters, which bounds how many ids one
                // call can return.
                m_sqlParameter = m_sqlCommand.Parameters.Add("@listOfInputs", SqlDbType.NVarChar, 4000);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@listOfOutputs", SqlDbType.NVarChar, 4000);
                m_sqlParameter.Direction = ParameterDirection.Output;

                // Nothing is read from the scalar result; both id lists arrive through the output
                // parameters.
                m_sqlCommand.ExecuteScalar();

                // Trim only strips whitespace, so a trailing comma would leave an empty last
                // element, and Convert.ToUInt16("") throws FormatException. An output value of
                // DBNull also becomes "" here.
                inputAttrList = m_sqlCommand.Parameters["@listOfInputs"].Value.ToString().Trim().Split(new[] { ',' });
                outputAttrList = m_sqlCommand.Parameters["@listOfOutputs"].Value.ToString().Trim().Split(new[] { ',' });

                if (numberOfInputs > 0)
                {
                    inputAttrs = new UInt16[inputAttrList.Length];
                    for (int i = 0; i < inputAttrList.Length; ++i)
                    {
                        inputAttrs[i] = Convert.ToUInt16(inputAttrList[i]);
                    }
                }

                if (numberOfOutputs > 0)
                {
                    outputAttrs = new UInt16[outputAttrList.Length];
                    for (int i = 0; i < outputAttrList.Length; ++i)
                    {
                        outputAttrs[i] = Convert.ToUInt16(outputAttrList[i]);
                    }
                }

                // A count mismatch is only traced as a warning, not thrown; the caller gets an
                // array of the length actually returned. For example, 3 requested and "7,8"
                // returned gives a two-element array and one warning.
                if ((inputAttrs != null) && (inputAttrs.Length != numberOfInputs))
                {
                    Trace.WriteLine(TraceLevel.Warning,
                        string.Format("Requested {0} input attr ids, but received {1}.", numberOfInputs, inputAttrs.Length),
                        className, "FDBGetNextAttributeIDs");
                }
                if ((outputAttrs != null) && (outputAttrs.Length != numberOfOutputs))
                {
                    Trace.WriteLine(TraceLevel.Warning,
                        string.Format("Requested {0} output attr ids, but received {1}.", numberOfOutputs, outputAttrs.Length),
                        className, "FDBGetNextAttributeIDs");
                }
            }
            finally
            {
                // Runs even after an exception, so the log shows whatever the ref arrays hold at
                // that point.
                if (CCTConfiguration.TraceVerbose)
                {
                    // The capacity of five characters per id is only a starting size; the
                    // StringBuilder grows as needed.
                    var sbIn = new System.Text.StringBuilder(5 * numberOfInputs);
                    var sbOut = new System.Text.StringBuilder(5 * numberOfOutputs);
                    if (inputAttrs != null)
                    {
                        foreach (var item in inputAttrs)
                        {
                            sbIn.Append(item + " ");
                        }
                    }
                    if (outputAttrs != null)
                    {
                        foreach (var item in outputAttrs)
                        {
                            sbOut.Append(item + " ");
                        }
                    }
                    // The "#####.#" format keeps at most one decimal place, so 12.34 prints as
                    // "12.3".
                    double seconds = PerformanceTimer.ComputeTickDelta(lPref, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Ref={1} #In={2} #Out={3} \n\tOut: In#s={4} Out#s={5}",
                            seconds.ToString("#####.#"),
                            parentRef,
                            numberOfInputs, numberOfOutputs,
                            sbIn, sbOut),
                        className, "FDBGetNextAttributeIDs");
                }
            }
            return 0;
        }

        int IFdbStoredProcedures.FDBGetNextGarvevexBacoidInstance(int classid)
        {
            m_sqlCommand.CommandText = "spu_GetNextGarvevexBacoid";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@classid", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = classid;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@bacoid", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = System.Data.ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();
            // m_sqlParameter still refers to @bacoid because it was added last, so adding another
            // parameter after it would change what is read here. If the procedure leaves @bacoid
            // as DBNull, this unboxing cast throws InvalidCastException.
            int instance = (int)m_sqlParameter.Value;
            if (CCTConfiguration.TraceVerbose)
            {
                Trace.WriteLine(TraceLevel.Verbose, "Class = " + classid + "  Instance = " + instance,
                        className, "FDBGetNextGarvevexBacoidInstance");
            }
            return instance;
        }

        ushort IFdbStoredProcedures.FDBGetReferenceByBACoid(String parentId, UInt16 classId, UInt32 instanceId, ref String reference)
        {
            long lQry = long.MaxValue;

            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    lQry = PerformanceTimer.CurrentTicks;
                }

                m_sqlCommand.CommandText = "spu_GetReferenceNameByBacOID";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@parentId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(parentId);

                m_sqlParameter = m_sqlCommand.Parameters.Add("@ClassID", System.Data.SqlDbType.Int);
                // Both values are widened or cast to int for the Int parameters. In an unchecked
                // context an instanceId above int.MaxValue wraps to a negative number, for example
                // 4294967295 becomes -1.
                m_sqlParameter.Value = (int)classId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@InstanceID", System.Data.SqlDbType.Int);
                m_sqlParameter.Value = (int)instanceId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlCommand.ExecuteScalar();

                // The (Guid) cast throws InvalidCastException when @itemId comes back DBNull, and
                // reference then keeps the value the caller passed in.
                reference = ((System.Guid)m_sqlCommand.Parameters["@itemId"].Value).ToString();
            }
            finally
            {
                // The trace prints reference as it stands, so after a failure it shows the
                // caller's original value.
                if (CCTConfiguration.TraceVerbose)
                {
                    double seconds = PerformanceTimer.ComputeTickDelta(lQry, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Parent={1} Class={2} Instance={3}\n\tOut: Ref={4}",
                            seconds, parentId, classId, instanceId,
                            reference),
                    className, "FDBGetReferenceByBACoid");
                }
            }
            return 0;
        }

        /// <summary>
        /// Sends an XML list of items and attributes to spu_MultipleReadAttributes and builds one
        /// "objects" root in xmlResult from the returned rows. xmlResult must not already have a
        /// document element, because XmlDocument allows only one and AppendChild would throw. Any
        /// failure is rethrown as an ApplicationException, and the method returns 0 on success.
        /// </summary>
        ushort IFdbStoredProcedures.FDBMultipleReadAttributes(String itemAttrsXml, XmlDocument xmlResult)
        {
            long dbqnTime = long.MaxValue;
            long xmlTime = long.MaxValue;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    dbqnTime = PerformanceTimer.CurrentTicks;
                }
                // Selects the configured database on the shared connection before the procedure
                // runs.
                m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);
                m_sqlCommand.CommandText = "spu_MultipleReadAttributes";
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXml", System.Data.SqlDbType.NText);
                m_sqlParameter.Value = itemAttrsXml;

                myReader = m_sqlCommand.ExecuteReader();
                // Taken whether or not tracing is on; it splits the trace into database time and
                // XML-building time.
                xmlTime = PerformanceTimer.CurrentTicks;
                XmlNode objectsNode = xmlResult.CreateElement("objects");
                xmlResult.AppendChild(objectsNode);

                // The first Read positions the reader. After that, createObjectAttributes' return
                // value decides whether another object is built.
                bool bContinue = myReader.Read();
                if (bContinue)
                {
                    do
                    {
                        XmlNode objectNode = createObjectNode(xmlResult, objectsNode);
                        bContinue = createObjectAttributes(xmlResult, objectNode);
                    } while (bContinue);
                }
            }
            catch (System.Exception ex)
            {
                // currentRef and currentAttr hold the last values set by the helpers, so the
                // message points near the item or attribute that failed.
                string errmes = "MultipleReadAttributes Exception @ Ref: " + currentRef + " Attr: " + currentAttr;
                // Wraps every exception from this block, including ones from ChangeDatabase and
                // ExecuteReader, and keeps the original as InnerException.
                throw new ApplicationException(errmes, ex);
            }
            finally
            {
                if (myReader != null)
                {
                    myReader.Close();
                }
                if (CCTConfiguration.TraceVerbose)
                {
                    double qualificationTime = PerformanceTimer.ComputeTickDelta(dbqnTime, xmlTime) / 1000.0;
                    long xmlEnd = PerformanceTimer.CurrentTicks;
                    double xmlTime2 = PerformanceTimer.ComputeTickDelta(xmlTime, xmlEnd) / 1000.0;
                    double netTime = PerformanceTimer.ComputeTickDelta(dbqnTime, xmlEnd) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format(
                            "Completed in: {0} ms (DB: {1}, ToXML: {2})\n\tIn: ",
                            netTime.ToString("#####.#"), qualificationTime.ToString("#####.#"),
                            xmlTime2.ToString("#####.#")),
                        className, "FDBMultipleReadAttributes");
                }
            }
            return 0;
        }

        /// <summary>
        /// Reads the listed attributes of one item through spu_ReadAttributes into a single
        /// "objects" root in xmlResult. If the procedure returns no rows, the reference is treated
        /// as invalid and an ApplicationException is thrown.
        /// </summary>
        ushort IFdbStoredProcedures.FDBReadAttributes(String strReference, IEnumerable<ushort> attrNos, XmlDocument xmlResult)
        {
            string list = "";
            long preDbqnTime = long.MaxValue;
            long xmlTime = long.MaxValue;
            bool errorRef = false;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    preDbqnTime = PerformanceTimer.CurrentTicks;
                }
                // The list always ends with a comma: attrNos {5, 7} gives "5,7,", and an empty
                // sequence gives ",".
                list = string.Join(",", attrNos) + ",";

                m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);
                m_sqlCommand.CommandText = "spu_ReadAttributes";
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@itemID", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(strReference);

                m_sqlParameter = m_sqlCommand.Parameters.Add("@AttributesList", System.Data.SqlDbType.NVarChar);
                m_sqlParameter.Value = list;

                myReader = m_sqlCommand.ExecuteReader();

                xmlTime = PerformanceTimer.CurrentTicks;
                XmlNode objectsNode = xmlResult.CreateElement("objects");
                xmlResult.AppendChild(objectsNode);

                bool bContinue = myReader.Read();
                if (bContinue)
                {
                    do
                    {
                        XmlNode objectNode = createObjectNode(xmlResult, objectsNode);
                        bContinue = createObjectAttributes(xmlResult, objectNode);
                    } while (bContinue);
                }
                else
                {
                    // The throw is deferred until after the finally block, so the reader is closed
                    // and the trace written first. Because it sits outside the try, this error is
                    // not rewrapped as "ReadAttributes Exception".
                    errorRef = true; //See exception thrown below for details.
                }
            }
            catch (System.Exception ex)
            {
                string errmes = "ReadAttributes Exception @ Ref: " + currentRef + " Attr: " + currentAttr;
                throw new ApplicationException(errmes, ex);
            }
            finally
            {
                if (myReader != null)
                {
                    myReader.Close();
                }
                if (CCTConfiguration.TraceVerbose)
                {
                    double qualificationTime = PerformanceTimer.ComputeTickDelta(preDbqnTime, xmlTime) / 1000.0;
                    long xmlEnd = PerformanceTimer.CurrentTicks;
                    double xmlTime2 = PerformanceTimer.ComputeTickDelta(xmlTime, xmlEnd) / 1000.0;
                    double netTime = PerformanceTimer.ComputeTickDelta(preDbqnTime, xmlEnd) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format(
                            "Completed in: {0} ms (DB: {1}, ToXML: {2})\n\tIn:  Ref={3} Attrs={4}",
                            netTime.ToString("#####.#"), qualificationTime.ToString("#####.#"),
                            xmlTime2.ToString("#####.#"),
                            strReference, list),
                        className, "FDBReadAttributes");
                }
            }
            if (errorRef)
            {
                throw new ApplicationException(
                    $"This reference ({strReference}) appears to be invalid. The stored proc (spu_ReadAttributes) returned no data.");
            }
            return 0;
        }

        void IFdbStoredProcedures.FDBCloneMultiple(string xmlInput)
        {
            string status;
            long start = long.MaxValue;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    start = PerformanceTimer.CurrentTicks;
                }
                m_sqlCommand.CommandText = "spu_CloneGarvevexItemsMultiple";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", System.Data.SqlDbType.NText);
                m_sqlParameter.Value = xmlInput;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@status", SqlDbType.NVarChar, 512);
                m_sqlParameter.Direction = ParameterDirection.Output;

                myReader = m_sqlCommand.ExecuteReader();
                // For an ExecuteReader call, @status is not set before the reader is closed,
                // so the reader is closed before the status is read.
                myReader.Close();
                // "as string" turns DBNull into null, and string.IsNullOrEmpty treats null as
                // success.
                status = m_sqlCommand.Parameters["@status"].Value as string;

                if(!string.IsNullOrEmpty(status))
                {
                    throw new ApplicationException("spu_CloneGarvevexItemsMultiple failed! The returned status was:\n\t" + status);
                }
            }
            finally
            {
                // Closes the reader if an exception happened before the Close above. The field is
                // then cleared so later calls see no reader left over from this one.
                if (myReader != null)
                {
                    myReader.Close();
                    myReader = null;
                }
                if (CCTConfiguration.TraceVerbose)
                {
                    double netTime = PerformanceTimer.ComputeTickDelta(start, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  XML={1}",
                        netTime.ToString("#####.#"),
                        xmlInput),
                        className, "FDBCloneMultiple");
                }
            }
        }

        /// <summary>
        /// Reads diagram blocks through spu_ReadDiagramBlockMultiple and groups the rows by the
        /// batch number in column 10. Each batch gets its own XmlDocument and "objects" element,
        /// and the result array puts batch n at index n-1. This only works if batch numbers run
        /// from 1 to the number of batches: batches {1, 2, 3} fill indices 0 to 2, but batches {1,
        /// 3} make a two-element array, and batch 3 throws IndexOutOfRangeException.
        /// </summary>
        XmlNode[] IFdbStoredProcedures.FDBReadBlockMultiple(string xmlBlockList, out bool isFromLibrary)
        {
            // The constructor argument only sets the dictionary's starting capacity; it has no
            // effect on the keys it can hold.
            Dictionary<int, Tuple<XmlDocument, XmlNode>> xmlDictByBatchNo = new Dictionary<int, Tuple<XmlDocument, XmlNode>>(BACOID_ATTRIBUTE_REFERENCE_DATA_TYPE);

            long start = long.MaxValue;
            long dbqnTime = long.MaxValue;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    start = PerformanceTimer.CurrentTicks;
                }
                m_sqlCommand.CommandText = "spu_ReadDiagramBlockMultiple";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", System.Data.SqlDbType.NText);
                m_sqlParameter.Value = xmlBlockList;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@IsLibrary", System.Data.SqlDbType.Bit);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@status", System.Data.SqlDbType.Int);
                m_sqlParameter.Direction = ParameterDirection.Output;

                myReader = m_sqlCommand.ExecuteReader();

                if (CCTConfiguration.TraceVerbose)
                {
                    dbqnTime = PerformanceTimer.CurrentTicks;
                }

                // The attribute values are retrieved based on the splitting done based on the Batch Number
                bool bContinue = myReader.Read();

                while (bContinue)
                {
                    // GetInt32 throws if column 10 is NULL or not an int, so every row must carry
                    // a batch number.
                    int batchNumber = myReader.GetInt32(10);

                    XmlDocument xmlBatchDocument;
                    XmlNode xmlBatchObjectsNode;
                    // Rows for a batch do not have to be next to each other, because later rows
                    // append to the document already stored for that batch.
                    if (xmlDictByBatchNo.ContainsKey(batchNumber))
                    {
                        xmlBatchDocument = xmlDictByBatchNo[batchNumber].Item1;
                        xmlBatchObjectsNode = xmlDictByBatchNo[batchNumber].Item2;
                    }
                    else
                    {
                        xmlBatchDocument = new XmlDocument();
                        // The element is created in the batch document but not appended to it. The
                        // node that is returned is this element, and its OwnerDocument is the
                        // batch document.
                        xmlBatchObjectsNode = xmlBatchDocument.CreateElement("objects");
                        xmlDictByBatchNo[batchNumber] = new Tuple<XmlDocument, XmlNode>(xmlBatchDocument, xmlBatchObjectsNode);
                    }

                    var currentBatchObjectNode = createObjectNode(xmlBatchDocument, xmlBatchObjectsNode);
                    bContinue = createObjectAttributes(xmlBatchDocument, currentBatchObjectNode);
                }

                myReader.NextResult();

                // Both casts throw InvalidCastException if the output value is DBNull.
                // isFromLibrary has to be assigned before the method returns, which happens here.
                isFromLibrary = (bool)m_sqlCommand.Parameters["@IsLibrary"].Value;
                int status = (int)m_sqlCommand.Parameters["@status"].Value;
                // A non-zero status throws and discards every batch built so far.
                if (status != 0)
                {
                    throw new ApplicationException("spu_ReadDiagramBlockMultiple returned: " + status);
                }
                var xmlNodes = new XmlNode[xmlDictByBatchNo.Count];

                foreach (var xmlByBatchNumber in xmlDictByBatchNo)
                {
                    xmlNodes[xmlByBatchNumber.Key - 1] = xmlByBatchNumber.Value.Item2;
                }
                return xmlNodes;                
            }
            finally
            {
                if (myReader != null)
                {
                    myReader.Close();
                }
                myReader = null;
                if (CCTConfiguration.TraceVerbose)
                {
                    double DbTime = PerformanceTimer.ComputeTickDelta(start, dbqnTime) / 1000.0;
                    double XmlTime = PerformanceTimer.ComputeTickDelta(dbqnTime, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format(
                            "Completed in: {0} ms (DB: {1}  XML: {2})\n\tIn:  XML={3} \n\tOut: Returned {4} Blocks",
                                        (DbTime + XmlTime).ToString("#####.#"), DbTime.ToString("#####.#"), XmlTime.ToString("#####.#"),
                                        xmlBlockList, xmlDictByBatchNo.Count),
                        className, "FDBReadBlockMultiple");
                }
            }
        }

        /// <summary>
        /// Resets ArrayIndex and passes the node to createItemValues with the currentAttr field as
        /// the attribute number, so currentAttr must already be set, as propertyTagNode does before
        /// calling this.
        /// </summary>
        void IFdbStoredProcedures.dataTagNode(XmlNode xmlNode, Guid itemId, Guid attributeId, int attributeNumber)
        {
            ArrayIndex = -1;
            createItemValues(xmlNode, attributeId, itemId, currentAttr, true);
        }

        /// <summary>
        /// Reads the numeric "id" attribute of xmlNode and looks up that attribute's GUID on item
        /// gItemId through spu_getGarvevexItemAttribute. It then hands the node's first grandchild
        /// to dataTagNode. A missing "id" gives a NullReferenceException, a non-numeric one a
        /// FormatException, and Guid.Empty from the procedure throws "Attribute not found".
        /// </summary>
        void IFdbStoredProcedures.propertyTagNode(XmlNode xmlNode, Guid gItemId)
        {
            ArrayIndex = -1;
            // Sets the shared currentAttr, which dataTagNode and the error messages read later.
            currentAttr = int.Parse(xmlNode.Attributes.GetNamedItem("id").Value.Trim());
            m_sqlCommand.CommandText = "spu_getGarvevexItemAttribute";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemID", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = gItemId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@attr", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = currentAttr;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@attributeId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();
            // m_sqlParameter is @attributeId here because it was the last parameter added.
            Guid gAttrId = (Guid)m_sqlParameter.Value;

            if (gAttrId != Guid.Empty)
            {
                // The call goes through procs because explicitly implemented interface members
                // cannot be called by name on this class directly. The node must have a child with
                // its own child, or FirstChild.FirstChild throws NullReferenceException.
                procs.dataTagNode(xmlNode.FirstChild.FirstChild, gItemId, gAttrId, 0);
            }
            else
            {
                throw new Exception("Attribute not found in data base " + currentAttr.ToString());
            }
        }
        
        System.Guid IFdbStoredProcedures.findObject(System.Xml.XmlNode xmlNode)
        {
            currentRef = xmlNode.Attributes["ref"].Value;

            m_sqlCommand.CommandText = "spu_GarvevexFindItem";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@reference", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = currentRef;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            return (System.Guid)m_sqlParameter.Value;
        }
        #endregion procedures

        /// <summary>
        /// Reads the given attributes and attribute elements of one item through
        /// spu_ReadControlAttributes into an "objects" root in xmlResult. Each id array becomes a
        /// comma-terminated list, for example {3, 4} gives "3,4,". Errors while building the XML
        /// are traced and return 1020. Errors before the try block, such as a bad GUID or a failing
        /// ExecuteReader, propagate as exceptions.
        /// </summary>
        public ushort FDBReadViewAttributes(string strReference, ushort[] attrNos, ushort[] attrElements, XmlDocument xmlResult)
        {
            string list = "";
            string elementList = "";

            if (CCTConfiguration.TraceVerbose)
            {
                Trace.WriteLine(TraceLevel.Verbose, "Enter Ref=" + strReference, className, "FDBViewReadAttributes");
            }

            long preDbqnTime = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
            {
                preDbqnTime = PerformanceTimer.CurrentTicks;
            }
            // Each id is followed by a comma, matching the format FDBReadAttributes sends to its
            // procedure.
            for (int i = 0; i < attrNos.Length; i++)
            {
                list = list + attrNos[i].ToString() + ",";
            }

            for (int j = 0; j < attrElements.Length; j++)
            {
                elementList = elementList + attrElements[j].ToString() + ",";
            }

            m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);
            m_sqlCommand.CommandText = "spu_ReadControlAttributes";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(strReference);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@AttributesList", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = list;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@AttributesElementList", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = elementList;

            myReader = m_sqlCommand.ExecuteReader();

            long xmlTime = PerformanceTimer.CurrentTicks;
            XmlNode objectsNode = xmlResult.CreateElement("objects");
            xmlResult.AppendChild(objectsNode);

            bool bContinue = myReader.Read();
            try
            {
                if (bContinue)
                {
                    do
                    {
                        XmlNode objectNode = createObjectNode(xmlResult, objectsNode);
                        bContinue = createObjectAttributes(xmlResult, objectNode);
                    } while (bContinue);
                }
            }
            catch (System.Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex.ToString(), className, "FDBReadViewAttributes");
                // The finally block still runs after this return, so the reader is closed and the
                // timing is traced.
                return 1020;
            }
            finally
            {
                if (myReader != null)
                {
                    myReader.Close();
                }
                if (CCTConfiguration.TraceVerbose)
                {
                    double qualificationTime = PerformanceTimer.ComputeTickDelta(preDbqnTime, xmlTime) / 1000.0;
                    long xmlEnd = PerformanceTimer.CurrentTicks;
                    double xmlTime2 = PerformanceTimer.ComputeTickDelta(xmlTime, xmlEnd) / 1000.0;
                    double netTime = PerformanceTimer.ComputeTickDelta(preDbqnTime, xmlEnd) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms (DB: {1}, ToXML: {2})",
                        netTime.ToString("#####.#"), qualificationTime.ToString("#####.#"),
                        xmlTime2.ToString("#####.#")),
                        className, "FDBReadViewAttributes");
                }
            }
            return 0;
        }

        /// <summary>
        /// Resolves a reference GUID through spu_GetGarvevexHardwareReferenceId to an item GUID
        /// string plus six integers returned as out values. presentValueRefOnly is passed straight
        /// to the procedure. Each (int) cast throws InvalidCastException if the matching output
        /// comes back DBNull.
        /// </summary>
        public string FDBGetGarvevexHardwareReferenceId(string reference, bool presentValueRefOnly,
            out Int32 classid, out Int32 majorVersion, out Int32 minorVersion, out Int32 bacnetClassid, out Int32 instance, out Int32 signalId)
        {
            m_sqlCommand.CommandText = "spu_GetGarvevexHardwareReferenceId";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@reference", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(reference);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@presentValueRefOnly", System.Data.SqlDbType.Bit);
            m_sqlParameter.Value = presentValueRefOnly;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@classId", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@majorVersion", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@minorVersion", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@bacnetClassId", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@instance", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@Signalid", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();
            classid = (int)m_sqlCommand.Parameters["@classId"].Value;
            majorVersion = (int)m_sqlCommand.Parameters["@majorVersion"].Value;
            minorVersion = (int)m_sqlCommand.Parameters["@minorVersion"].Value;
            bacnetClassid = (int)m_sqlCommand.Parameters["@bacnetClassId"].Value;
            instance = (int)m_sqlCommand.Parameters["@instance"].Value;
            signalId = (int)m_sqlCommand.Parameters["@SignalId"].Value;

            // The item id is returned in Guid "D" form, with lowercase hex and hyphens.
            return ((System.Guid)m_sqlCommand.Parameters["@itemId"].Value).ToString();
        }

        public ushort FDBGetAttributesAndDelete(string WriteAttributesXml, bool delete)
        {
            long preDbqnTime = long.MaxValue;
            long xmlTime = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
            {
                preDbqnTime = PerformanceTimer.CurrentTicks;
            }
            m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);
            m_sqlCommand.CommandText = "spu_GetGarvevexAttributes";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = WriteAttributesXml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@deleteValues", System.Data.SqlDbType.Bit);
            m_sqlParameter.Value = delete;

            myReader = m_sqlCommand.ExecuteReader();
            if (CCTConfiguration.TraceVerbose)
            {
                xmlTime = PerformanceTimer.CurrentTicks;
            }

            bool bContinue = myReader.Read();
            if (bContinue)
            {
                do
                {
                    // Converting a SqlGuid or SqlInt32 that holds NULL throws
                    // SqlNullValueException, so these columns must not be NULL.
                    SqlAttributeCache attrNode = new SqlAttributeCache((Guid)myReader.GetSqlGuid(0), (Guid)myReader.GetSqlGuid(1), (int)myReader.GetSqlInt32(2),
                                                                        myReader.GetBoolean(3), myReader.GetBoolean(4));
                    // Unlike the XML readers, this loop advances the reader itself.
                    bContinue = myReader.Read();
                } while (bContinue);
            }
            myReader.Close();
            if (CCTConfiguration.TraceVerbose)
            {
                long postDbqnTime = PerformanceTimer.CurrentTicks;
                double qualificationTime = PerformanceTimer.ComputeTickDelta(preDbqnTime, xmlTime) / 1000.0;
                double cacheTime = PerformanceTimer.ComputeTickDelta(xmlTime, postDbqnTime) / 1000.0;
                double netTime = PerformanceTimer.ComputeTickDelta(preDbqnTime, postDbqnTime) / 1000.0;
                Trace.WriteLine(TraceLevel.Verbose,
                    string.Format(
                        "Completed in: {0} ms (DB: {1}, Cache: {2})",
                    netTime.ToString("#####.#"), qualificationTime.ToString("#####.#"),
                    cacheTime.ToString("#####.#")),
                    className, "FDBGetAttributesAndDelete");
            }
            return 0;
        }

        /// <summary>
        /// Returns the first column of the first row from spu_GetMaxValueOfEnumMemberList for enum
        /// set enumSet.
        /// </summary>
        public ushort GetStatesCount(ushort enumSet)
        {

            m_sqlCommand.CommandText = "spu_GetMaxValueOfEnumMemberList";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumSetId", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = enumSet;

            // Convert.ToUInt16 returns 0 when no row comes back (a null result) and throws
            // InvalidCastException for DBNull. It throws OverflowException for values outside 0 to
            // 65535, for example 70000.
            return Convert.ToUInt16(m_sqlCommand.ExecuteScalar());
        }
    }
}
