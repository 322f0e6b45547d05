/*
 * Maps the database calls of the IFdbStoredProcedures interface onto SQL Server stored procedures,
 * using one SqlCommand, connection and data reader held in fields of this partial class. Each
 * method sets the command text, clears and refills the parameters, executes, and then reads
 * results from output parameters or walks a reader whose rows are turned into XML by the
 * createObjectNode and createObjectAttributes helpers. Every call overwrites the command, the last
 * added parameter, the reader and the currentRef and currentAttr fields, so one call's results
 * must be read before the next call starts. When CCTConfiguration.TraceVerbose is on, several
 * methods record PerformanceTimer ticks and write timings and inputs to the trace in a finally
 * block, so the trace line is written even when the call fails.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Xml;

using SolreTra.Garvevex.DataAccess.LocalRequests;
using TraceLevel = System.Diagnostics.TraceLevel;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    public partial class FdbStoredProcWrapper : IFdbStoredProcedures, IDisposable
    {
        #region Supported IFdbStoredProcedures Interface Methods

        /// <summary>
        /// Asks spu_GetNextAttributeIds to reserve new attribute numbers under the item whose GUID
        /// is parentRef, and fills inputAttrs and outputAttrs from two comma-separated output
        /// strings. An array is replaced only when its requested count is above zero; otherwise the
        /// caller's array is left as passed. The method returns 0 on every path that does not
        /// throw, so failures reach the caller as exceptions, for example a FormatException from
        /// new Guid when parentRef is not a GUID.
        /// </summary>
        ushort IFdbStoredProcedures.FDBGetNextAttributeIDs(string parentRef, int numberOfInputs, int numberOfOutputs,
            ref ushort[] inputAttrs, ref ushort[] outputAttrs)
        {
            // long.MaxValue is a placeholder; the start tick is set and later read only when
            // verbose tracing is on.
            long startTick = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
                startTick = PerformanceTimer.CurrentTicks;

            try
            {
                m_sqlCommand.CommandText = "spu_GetNextAttributeIds";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;

                // The command object is shared by all methods, so the previous call's parameters
                // would otherwise still be attached.
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@ItemId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(parentRef);

                m_sqlParameter = m_sqlCommand.Parameters.Add("@numberOfInputs", SqlDbType.Int);
                m_sqlParameter.Value = numberOfInputs;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@numberOfOutputs", SqlDbType.Int);
                m_sqlParameter.Value = numberOfOutputs;

                // Both lists come back as text of up to 4000 characters, and the parsing below
                // needs them to hold comma-separated numbers.
                m_sqlParameter = m_sqlCommand.Parameters.Add("@listOfInputs", SqlDbType.NVarChar, 4000);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@listOfOutputs", SqlDbType.NVarChar, 4000);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlCommand.ExecuteScalar();

                // Example: an output of "12,13,14" splits into three entries and becomes {12, 13,
                // 14}. A NULL or empty output turns into one empty entry, which Convert.ToUInt16
                // rejects with a FormatException if that list was requested; entries that are not
                // numbers from 0 to 65535 also throw.
                string[] inputs = m_sqlCommand.Parameters["@listOfInputs"].Value.ToString().Trim().Split(new char[] {','});
                string[] outputs = m_sqlCommand.Parameters["@listOfOutputs"].Value.ToString().Trim().Split(new char[] {','});

                // The array length follows the number of entries returned, not numberOfInputs.
                if (numberOfInputs > 0)
                {
                    inputAttrs = new ushort[inputs.Length];
                    for (int i = 0; i < inputs.Length; i++)
                    {
                        inputAttrs[i] = Convert.ToUInt16(inputs[i]);
                    }
                }

                if (numberOfOutputs > 0)
                {
                    outputAttrs = new ushort[outputs.Length];
                    for (int i = 0; i < outputs.Length; i++)
                    {
                        outputAttrs[i] = Convert.ToUInt16(outputs[i]);
                    }
                }

                // A count that differs from the request does not fail the call; it is only traced
                // as a warning, and the caller receives however many ids came back.
                if (inputAttrs != null && inputAttrs.Length != numberOfInputs)
                {
                    Trace.WriteLine(TraceLevel.Warning,
                        string.Format("Requested {0} input attr ids, but received {1}.", numberOfInputs, inputAttrs.Length), className,
                        "FDBGetNextAttributeIDs");

                }

                if (outputAttrs != null && outputAttrs.Length != numberOfOutputs)
                {
                    Trace.WriteLine(TraceLevel.Warning,
                        string.Format("Requested {0} output attr ids, but received {1}.", numberOfOutputs, outputAttrs.Length), className,
                        "FDBGetNextAttributeIDs");
                }

            }
            finally
            {
                // Runs in finally, so the timing and any ids obtained so far are traced even when
                // the procedure or the parsing throws.
                if (CCTConfiguration.TraceVerbose)
                {
                    // Only an initial capacity; the StringBuilder grows if the ids need more room.
                    StringBuilder inStr = new StringBuilder(5*numberOfInputs);
                    StringBuilder outStr;

                    if (inputAttrs != null)
                    {
                        foreach (ushort s in inputAttrs)
                        {
                            inStr.Append(s + " ");
                        }
                    }
                    outStr = new StringBuilder(5*numberOfOutputs);
                    if (outputAttrs != null)
                    {
                        foreach (ushort s in outputAttrs)
                        {
                            outStr.Append(s + " ");
                        }
                    }
                    double tickdelta = PerformanceTimer.ComputeTickDelta(startTick, PerformanceTimer.CurrentTicks)/1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Ref={1} #In={2} #Out={3} " + "\n\tOut: In#s={4} Out#s={5}",
                            tickdelta.ToString("#####.#"), parentRef, numberOfInputs, numberOfOutputs, inStr, outStr),
                            className, "FDBGetNextAttributeIDs");
                }
            }
            return 0;
        }

        /// <summary>
        /// Gets the next instance number for a class from spu_GetNextGarvevexBacoid through an
        /// output parameter. There is no try block, so database errors, and a NULL output that
        /// makes the int cast throw InvalidCastException, reach the caller directly.
        /// </summary>
        int IFdbStoredProcedures.FDBGetNextGarvevexBacoidInstance(int classid)
        {
            m_sqlCommand.CommandText = "spu_GetNextGarvevexBacoid";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;

            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@classid", SqlDbType.Int);
            m_sqlParameter.Value = classid;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@bacoid", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // m_sqlParameter still refers to @bacoid here because it was the last parameter added,
            // so its Value holds the output once ExecuteScalar returns.
            int nextInstance = (int) m_sqlParameter.Value;

            if (CCTConfiguration.TraceVerbose)
                Trace.WriteLine(TraceLevel.Verbose, "Class = " + classid + "  Instance = " + nextInstance, className,
                    "FDBGetNextGarvevexBacoidInstance");

            return nextInstance;
        }

        /// <summary>
        /// Resolves the item GUID for a class and instance number under a parent item through
        /// spu_GetReferenceNameByBacOID and returns it in reference as a GUID string. If the call
        /// throws, reference keeps the caller's value, and that is what the trace shows.
        /// </summary>
        ushort IFdbStoredProcedures.FDBGetReferenceByBACoid(string parentId, ushort classId, uint instanceId, ref string reference)
        {
            long startTick = long.MaxValue;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                    startTick = PerformanceTimer.CurrentTicks;

                m_sqlCommand.CommandText = "spu_GetReferenceNameByBacOID";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;

                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@parentId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(parentId);

                m_sqlParameter = m_sqlCommand.Parameters.Add("@ClassID", SqlDbType.Int);
                m_sqlParameter.Value = (int) classId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@InstanceID", SqlDbType.Int);
                // The uint instance is cast to int for the Int parameter; in an unchecked context
                // a value above int.MaxValue wraps, for example 4294967295 becomes -1.
                m_sqlParameter.Value = (int) instanceId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlCommand.ExecuteScalar();

                // Guid.ToString gives the hyphenated form of 32 hex digits; a NULL output makes
                // the Guid cast throw instead.
                reference = ((Guid) m_sqlCommand.Parameters["@itemId"].Value).ToString();
            }
            finally
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    double tickdelta = PerformanceTimer.ComputeTickDelta(startTick, PerformanceTimer.CurrentTicks)/1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Parent={1} Class={2} Instance={3}\n\tOut: Ref={4}", tickdelta,
                            parentId, classId, instanceId, reference), className, "FDBGetReferenceByBACoid");
                }
            }
            return 0;
        }

        /// <summary>
        /// Reads attributes of several items described by itemAttrsXml through
        /// spu_MultipleReadAttributes and appends them to xmlResult under a new objects root
        /// element. xmlResult must not already have a root element, because XmlDocument allows only
        /// one and AppendChild would throw. Any failure is rethrown as an ApplicationException that
        /// names the values currentRef and currentAttr hold at that moment, with the original
        /// exception kept as InnerException.
        /// </summary>
        ushort IFdbStoredProcedures.FDBMultipleReadAttributes(string itemAttrsXml, XmlDocument xmlResult)
        {
            long startTick2 = long.MaxValue;
            long startTick3 = long.MaxValue;

            try
            {
                if (CCTConfiguration.TraceVerbose)
                    startTick2 = PerformanceTimer.CurrentTicks;

                // Switches the connection to the configured FDB database before the call, and that
                // database stays selected on the connection afterwards.
                m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);

                // CommandType is not set here, so the command keeps whatever type the shared
                // command already has.
                m_sqlCommand.CommandText = "spu_MultipleReadAttributes";

                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXml", SqlDbType.NText);
                m_sqlParameter.Value = itemAttrsXml;

                myReader = m_sqlCommand.ExecuteReader();

                // Set unconditionally; it marks where the database part ends and the XML building
                // starts for the timing split below.
                startTick3 = PerformanceTimer.CurrentTicks;

                XmlNode n = xmlResult.CreateElement("objects");
                xmlResult.AppendChild(n);

                // Each pass creates one object element and lets createObjectAttributes add its
                // attributes. The loop continues only while that helper returns true, so its
                // return value is the only thing that ends the loop.
                bool gotRow = myReader.Read();
                if (gotRow)
                {
                    do
                    {
                        XmlNode nodeObj = createObjectNode(xmlResult, n);
                        // create attributes...
                        gotRow = createObjectAttributes(xmlResult, nodeObj);
                    } while (gotRow);
                }
            }
            catch (Exception ex)
            {
                string summary = "MultipleReadAttributes Exception @ Ref: " + currentRef + " Attr: " + currentAttr;
                throw new ApplicationException(summary, ex);
            }
            finally
            {
                // Closing the reader on every path frees the connection for its next command,
                // since a SqlConnection without MARS allows one open reader. The field is not
                // reset to null here.
                if (myReader != null)
                {
                    myReader.Close();
                }

                if (CCTConfiguration.TraceVerbose)
                {
                    // Splits the elapsed time into database time (startTick2 to startTick3) and
                    // XML building time (startTick3 to stop); the two add up to the total.
                    double dbDelta = PerformanceTimer.ComputeTickDelta(startTick2, startTick3) / 1000.0;
                    long stop = PerformanceTimer.CurrentTicks;
                    double toXMLDelta = PerformanceTimer.ComputeTickDelta(startTick3, stop) / 1000.0;
                    double total = PerformanceTimer.ComputeTickDelta(startTick2, stop) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms (DB: {1}, ToXML: {2})\n\tIn: ", total.ToString("#####.#"),
                            dbDelta.ToString("#####.#"), toXMLDelta.ToString("#####.#")), className, "FDBMultipleReadAttributes");
                }
            }

            return 0;
        }

        /// <summary>
        /// Reads the given attribute numbers of one item through spu_ReadAttributes and writes them
        /// into xmlResult under a new objects root, which requires xmlResult to have no root
        /// element yet. Other failures are rewrapped with currentRef and currentAttr, as in
        /// FDBMultipleReadAttributes.
        /// </summary>
        ushort IFdbStoredProcedures.FDBReadAttributes(string strReference, IEnumerable<ushort> attrNos, XmlDocument xmlResult)
        {
            var id = string.Empty;
            long startTick = long.MaxValue;
            long startTick2 = long.MaxValue;
            bool blnMissingObject = false;

            try
            {
                if (CCTConfiguration.TraceVerbose)
                    startTick = PerformanceTimer.CurrentTicks;

                // Example: attrNos {3, 7, 12} gives "3,7,12," with a trailing comma after the last
                // number; an empty sequence gives ",".
                id = string.Join(",", attrNos) + ",";
                m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);

                m_sqlCommand.CommandText = "spu_ReadAttributes";

                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@itemID", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(strReference);

                m_sqlParameter = m_sqlCommand.Parameters.Add("@AttributesList", SqlDbType.NVarChar);
                m_sqlParameter.Value = id;

                myReader = m_sqlCommand.ExecuteReader();

                startTick2 = PerformanceTimer.CurrentTicks;

                XmlNode n = xmlResult.CreateElement("objects");
                xmlResult.AppendChild(n);

                bool gotRow = myReader.Read();
                if (gotRow)
                {
                    do
                    {
                        XmlNode nodeObj = createObjectNode(xmlResult, n);
                        // create attributes...
                        gotRow = createObjectAttributes(xmlResult, nodeObj);
                    } while (gotRow);
                }
                else
                {
                    // Recorded rather than thrown here, so the missing-item ApplicationException
                    // is raised after finally, once the reader is closed and the trace written,
                    // and it escapes the catch that rewraps other errors.
                    blnMissingObject = true;
                }
            }
            catch (Exception ex)
            {
                string summary = "ReadAttributes Exception @ Ref: " + currentRef + " Attr: " + currentAttr;
                throw new ApplicationException(summary, ex);
            }
            finally
            {
                if (myReader != null)
                {
                    myReader.Close();
                }

                if (CCTConfiguration.TraceVerbose)
                {
                    double dbDelta = PerformanceTimer.ComputeTickDelta(startTick, startTick2) / 1000.0;
                    long stop = PerformanceTimer.CurrentTicks;
                    double toXMLDelta = PerformanceTimer.ComputeTickDelta(startTick2, stop) / 1000.0;
                    double total = PerformanceTimer.ComputeTickDelta(startTick, stop) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms (DB: {1}, ToXML: {2})\n\tIn:  Ref={3} Attrs={4}",
                        total.ToString("#####.#"), dbDelta.ToString("#####.#"), toXMLDelta.ToString("#####.#"), strReference, id), className, "FDBReadAttributes");
                }
            }

            if (blnMissingObject)
            {
                throw new ApplicationException(string.Format("This reference ({0}) appears to be invalid. The stored proc (spu_ReadAttributes) returned no data.", strReference));
            }
            return 0;
        }

        void IFdbStoredProcedures.FDBCloneMultiple(string xmlInput)
        {
            string statusMsg;
            long startTime = long.MaxValue;

            try
            {
                if (CCTConfiguration.TraceVerbose)
                    startTime = PerformanceTimer.CurrentTicks;

                m_sqlCommand.CommandText = "spu_CloneGarvevexItemsMultiple";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", SqlDbType.NText);
                m_sqlParameter.Value = xmlInput;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@status", SqlDbType.NVarChar, 512);
                m_sqlParameter.Direction = ParameterDirection.Output;

                myReader = m_sqlCommand.ExecuteReader();
                // Output parameters are only available once the reader is closed
                myReader.Close();

                // The output is read after the reader is closed. A DBNull value is treated as no
                // status. Any non-empty status is treated as a failure.
                statusMsg = m_sqlCommand.Parameters["@status"].Value as string;

                if (!String.IsNullOrEmpty(statusMsg))
                {
                    throw new ApplicationException("spu_CloneGarvevexItemsMultiple failed! The returned status was:\n\t" + statusMsg);
                }
            }
            finally
            {
                // On success the reader is already closed, and closing a closed SqlDataReader
                // again has no effect.
                if (myReader != null)
                {
                    myReader.Close();
                    myReader = null;
                }

                if (CCTConfiguration.TraceVerbose)
                {
                    double tickDelta = PerformanceTimer.ComputeTickDelta(startTime, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose, String.Format("Completed in: {0} ms\n\tIn:  XML={1}", tickDelta.ToString("#####.#"), xmlInput), className, "FDBCloneMultiple");
                }
            }
        }

        XmlNode[] IFdbStoredProcedures.FDBReadBlockMultiple(string xmlBlockList, out bool isFromLibrary)
        {
            var hBlocks = new Dictionary<int, Tuple<XmlDocument, XmlNode>>(BACOID_ATTRIBUTE_REFERENCE_DATA_TYPE);
            long startTick = long.MaxValue;
            long startTick2 = long.MaxValue;

            try
            {
                if (CCTConfiguration.TraceVerbose)
                    startTick = PerformanceTimer.CurrentTicks;

                m_sqlCommand.CommandText = "spu_ReadDiagramBlockMultiple";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();

                m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", SqlDbType.NText);
                m_sqlParameter.Value = xmlBlockList;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@IsLibrary", SqlDbType.Bit);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlParameter = m_sqlCommand.Parameters.Add("@status", SqlDbType.Int);
                m_sqlParameter.Direction = ParameterDirection.Output;

                myReader = m_sqlCommand.ExecuteReader();

                if (CCTConfiguration.TraceVerbose)
                    startTick2 = PerformanceTimer.CurrentTicks;

                bool gotRow = myReader.Read();
                while (gotRow)
                {
                    // GetInt32 throws if column 10 is NULL or not an int, so every row must carry
                    // its block id there.
                    int blockId = myReader.GetInt32(10);

                    XmlDocument xmlResult;
                    XmlNode n;
                    if (hBlocks.ContainsKey(blockId))
                    {
                        xmlResult = hBlocks[blockId].Item1;
                        n = hBlocks[blockId].Item2;
                    }
                    else
                    {
                        xmlResult = new XmlDocument();
                        n = xmlResult.CreateElement("objects");
                        hBlocks[blockId] = new Tuple<XmlDocument, XmlNode>(xmlResult, n);
                    }

                    XmlNode nodeObj = createObjectNode(xmlResult, n);
                    // As in the other readers, the loop ends only when createObjectAttributes
                    // returns false.
                    gotRow = createObjectAttributes(xmlResult, nodeObj);
                }

                // Output parameters are only available once the result set is closed
                myReader.NextResult();

                // These casts throw InvalidCastException if the procedure leaves either output
                // NULL.
                isFromLibrary = (bool)m_sqlCommand.Parameters["@IsLibrary"].Value;
                int status = (int)m_sqlCommand.Parameters["@status"].Value;

                if (status != 0)
                {
                    throw new ApplicationException($"spu_ReadDiagramBlockMultiple returned: {status}");
                }

                // Block ids must run from 1 to the number of blocks with no gaps. Example: ids 1,
                // 2 and 3 fill results[0] to results[2]. With ids 1 and 3 the array has length 2,
                // and id 3 then indexes results[2], which throws IndexOutOfRangeException.
                XmlNode[] results = new XmlNode[hBlocks.Count];
                foreach (var kvp in hBlocks)
                {
                    results[kvp.Key - 1] = kvp.Value.Item2;
                }

                return results;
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
                    double dbDelta = PerformanceTimer.ComputeTickDelta(startTick, startTick2) / 1000.0;
                    double toXMLDelta = PerformanceTimer.ComputeTickDelta(startTick2, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms (DB: {1}  XML: {2})\n\tIn:  XML={3} \n\tOut: Returned {4} Blocks",
                        (dbDelta + toXMLDelta).ToString("#####.#"), dbDelta.ToString("#####.#"), toXMLDelta.ToString("#####.#"),
                        xmlBlockList, hBlocks.Count), className, "FDBReadBlockMultiple");
                }
            }
        }

        /// <summary>
        /// Resets ArrayIndex to -1 and has createItemValues write the values for the node. The
        /// attribute number passed on is the currentAttr field, which propertyTagNode sets before
        /// it calls here. createItemValues takes the attribute id before the item id.
        /// </summary>
        void IFdbStoredProcedures.dataTagNode(XmlNode xmlNode, Guid itemId, Guid attributeId, int attributeNumber)
        {
            ArrayIndex = -1;
            createItemValues(xmlNode, attributeId, itemId, currentAttr, true);
        }

        /// <summary>
        /// Resolves the attribute GUID for the attribute number in the node's id attribute on item
        /// gItemId, then hands the node's first grandchild to dataTagNode. currentAttr is set
        /// first, so dataTagNode and later error messages see this attribute number.
        /// </summary>
        void IFdbStoredProcedures.propertyTagNode(XmlNode xmlNode, Guid gItemId)
        {
            ArrayIndex = -1;
            // Example: id=" 42 " yields currentAttr 42. A missing id attribute causes a
            // NullReferenceException, and a non-numeric one a FormatException.
            currentAttr = int.Parse(xmlNode.Attributes.GetNamedItem("id").Value.Trim());

            m_sqlCommand.CommandText = "spu_getGarvevexItemAttribute";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;

            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemID", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = gItemId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@attr", SqlDbType.Int);
            m_sqlParameter.Value = currentAttr;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@attributeId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // m_sqlParameter is @attributeId, the last parameter added; a NULL output makes this
            // cast throw before the Guid.Empty check.
            Guid attributeId = (Guid) m_sqlParameter.Value;
            if (attributeId != Guid.Empty)
            {
                // If the node has no child this throws NullReferenceException; if its first child
                // has no child, null is passed on.
                procs.dataTagNode(xmlNode.FirstChild.FirstChild,
                    gItemId, attributeId, 0);
            }
            else
            {
                throw new Exception("Attribute not found in data base " + currentAttr);
            }
        }

        /// <summary>
        /// Looks up the item GUID for the node's ref attribute through spu_GarvevexFindItem and
        /// stores the reference text in currentRef, where the read methods' error messages pick it
        /// up. A missing ref attribute throws NullReferenceException, and a NULL output makes the
        /// Guid cast throw.
        /// </summary>
        Guid IFdbStoredProcedures.findObject(XmlNode xmlNode)
        {
            currentRef = xmlNode.Attributes["ref"].Value;

            m_sqlCommand.CommandText = "spu_GarvevexFindItem";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;

            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@reference", SqlDbType.NVarChar);
            m_sqlParameter.Value = currentRef;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            return (Guid) m_sqlParameter.Value;
        }

        #endregion // Supported IFdbStoredProcedures Interface Methods

        #region Unsupported IFdbStoredProcedures Interface Methods

        /// <summary>
        /// Reads selected attributes and attribute elements of one item through
        /// spu_ReadControlAttributes into xmlResult under a new objects root. An error while
        /// building the XML is traced and reported by returning 1020 instead of throwing. Errors in
        /// the setup and in ExecuteReader happen before the try and propagate unchanged. An item
        /// with no rows returns 0 with an empty objects element.
        /// </summary>
        public ushort FDBReadViewAttributes(string strReference, ushort[] attrNos, ushort[] attrElements, XmlDocument xmlResult)
        {
            string id = "";
            string ae = "";
            long startTick = long.MaxValue;

            if (CCTConfiguration.TraceVerbose)
            {
                Trace.WriteLine(TraceLevel.Verbose, "Enter Ref=" + strReference, className, "FDBViewReadAttributes");
                startTick = PerformanceTimer.CurrentTicks;
            }

            // Both lists end with a comma: attrNos {5, 9} gives "5,9," and an empty array gives an
            // empty string.
            for (int i = 0; i < attrNos.Length; i++)
            {
                id = id + attrNos[i].ToString() + ",";
            }
            for (int i = 0; i < attrElements.Length; i++)
            {
                ae = ae + attrElements[i].ToString() + ",";
            }

            m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);

            m_sqlCommand.CommandText = "spu_ReadControlAttributes";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(strReference);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@AttributesList", SqlDbType.NVarChar);
            m_sqlParameter.Value = id;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@AttributesElementList", SqlDbType.NVarChar);
            m_sqlParameter.Value = ae;

            myReader = m_sqlCommand.ExecuteReader();

            long startTick2 = PerformanceTimer.CurrentTicks;

            XmlNode n = xmlResult.CreateElement("objects");
            xmlResult.AppendChild(n);

            // ignoreobject is true while rows remain and drives the loop in the same way gotRow
            // does in the other readers.
            bool ignoreobject = myReader.Read();
            try
            {
                if (ignoreobject)
                {
                    do
                    {
                        XmlNode nodeObj = createObjectNode(xmlResult, n);
                        // create attributes...
                        ignoreobject = createObjectAttributes(xmlResult, nodeObj);
                    } while (ignoreobject);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex.ToString(), className, "FDBReadViewAttributes");
                // finally still runs, so the reader is closed and the timing traced before 1020 is
                // returned.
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
                    double dbDelta = PerformanceTimer.ComputeTickDelta(startTick, startTick2) / 1000.0;
                    long stop = PerformanceTimer.CurrentTicks;
                    double toXMLDelta = PerformanceTimer.ComputeTickDelta(startTick2, stop) / 1000.0;
                    double total = PerformanceTimer.ComputeTickDelta(startTick, stop) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        String.Format("Completed in: {0} ms (DB: {1}, ToXML: {2})", total.ToString("#####.#"), dbDelta.ToString("#####.#"),
                            toXMLDelta.ToString("#####.#")), className, "FDBReadViewAttributes");
                }
            }

            return 0;
        }

        /// <summary>
        /// Looks up a hardware reference for the item GUID in reference through
        /// spu_GetGarvevexHardwareReferenceId and returns the resulting item GUID as a string,
        /// copying six integer outputs into the out parameters. There is no try block or tracing,
        /// and any NULL output makes its cast throw InvalidCastException.
        /// </summary>
        public string FDBGetGarvevexHardwareReferenceId(string reference, bool presentValueRefOnly,
            out int classid, out int majorVersion, out int minorVersion, out int bacnetClassid, out int instance, out int signalId)
        {
            m_sqlCommand.CommandText = "spu_GetGarvevexHardwareReferenceId";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@reference", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(reference);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@presentValueRefOnly", SqlDbType.Bit);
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

            // Outputs are read by name from the parameter collection, because m_sqlParameter
            // refers only to the last parameter added.
            classid = (int) m_sqlCommand.Parameters["@classId"].Value;
            majorVersion = (int) m_sqlCommand.Parameters["@majorVersion"].Value;
            minorVersion = (int) m_sqlCommand.Parameters["@minorVersion"].Value;
            bacnetClassid = (int) m_sqlCommand.Parameters["@bacnetClassId"].Value;
            instance = (int) m_sqlCommand.Parameters["@instance"].Value;
            signalId = (int) m_sqlCommand.Parameters["@SignalId"].Value;

            return ((Guid) m_sqlCommand.Parameters["@itemId"].Value).ToString();
        }

        /// <summary>
        /// Sends WriteAttributesXml and the delete flag to spu_GetGarvevexAttributes and passes
        /// each returned row to a new SqlAttributeCache. Nothing is written to a document, and the
        /// method returns 0. There is no finally block, so the reader is closed only when the loop
        /// completes.
        /// </summary>
        public ushort FDBGetAttributesAndDelete(string WriteAttributesXml, bool delete)
        {
            long startTick = long.MaxValue;
            long startTick2 = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
                startTick = PerformanceTimer.CurrentTicks;

            m_sqlConn.ChangeDatabase(CCTConfiguration.FdbDataBaseName);

            m_sqlCommand.CommandText = "spu_GetGarvevexAttributes";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", SqlDbType.NText);
            m_sqlParameter.Value = WriteAttributesXml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@deleteValues", SqlDbType.Bit);
            m_sqlParameter.Value = delete;

            myReader = m_sqlCommand.ExecuteReader();

            if (CCTConfiguration.TraceVerbose)
                startTick2 = PerformanceTimer.CurrentTicks;

            bool ignoreobject = myReader.Read();
            if (ignoreobject)
            {
                do
                {
                    // Columns 0 and 1 are read as GUIDs, 2 as an int, and 3 and 4 as booleans; a
                    // NULL in any of them throws SqlNullValueException. No reference to the new
                    // object is kept in this method.
                    new SqlAttributeCache((Guid) myReader.GetSqlGuid(0), (Guid) myReader.GetSqlGuid(1), (int) myReader.GetSqlInt32(2), myReader.GetBoolean(3), myReader.GetBoolean(4));
                    ignoreobject = myReader.Read();
                } while (ignoreobject);
            }
            myReader.Close();

            if (CCTConfiguration.TraceVerbose)
            {
                long stop = PerformanceTimer.CurrentTicks;
                double dbDelta = PerformanceTimer.ComputeTickDelta(startTick, startTick2) / 1000.0;
                double cacheDelta = PerformanceTimer.ComputeTickDelta(startTick2, stop) / 1000.0;
                double total = PerformanceTimer.ComputeTickDelta(startTick, stop) / 1000.0;
                Trace.WriteLine(TraceLevel.Verbose,
                    String.Format("Completed in: {0} ms (DB: {1}, Cache: {2})", total.ToString("#####.#"), dbDelta.ToString("#####.#"),
                        cacheDelta.ToString("#####.#")), className, "FDBGetAttributesAndDelete");
            }

            return 0;
        }

        /// <summary>
        /// Returns the scalar from spu_GetMaxValueOfEnumMemberList for the enum set as a ushort.
        /// Example: a result of 4 gives 4, and no rows give null, which Convert turns into 0. A
        /// database NULL throws InvalidCastException, and a value above 65535 throws
        /// OverflowException.
        /// </summary>
        public ushort GetStatesCount(ushort enumSet)
        {
            m_sqlCommand.CommandText = "spu_GetMaxValueOfEnumMemberList";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumSetId", SqlDbType.Int);
            m_sqlParameter.Value = enumSet;

            return Convert.ToUInt16(m_sqlCommand.ExecuteScalar());
        }

        #endregion
    }
}
