/*
 * Turns object XML into the compact item and value XML that stored procedures consume, and wraps
 * the stored procedures that open a system, create items, values and mapping assemblies, read a
 * version and look up item ids. BuildObjectXml gives each object node a new GUID, resolves its
 * parent from its dotted or slashed reference, and stamps the GUID back onto the node as itemId.
 * BuildValueXml then reads that itemId, looks up attribute ids per property and hands the typed
 * value subtree to the recursive FdbCreateValue, which relies on writeValueMisc for nesting level,
 * array position and attribute-id index. The wrappers share one SqlCommand: each clears its
 * parameters, sets the procedure name, executes it and reads the outputs, while WriteDataSetParms
 * binds that same command as the data adapter's insert command. ArrayIndex and level are class
 * fields that FdbCreateValue changes across its recursion, and BuildValueXml resets ArrayIndex
 * after each property.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using System.IO;
using System.Collections.Generic;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.LocalRequests;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    public partial class FdbStoredProcWrapper : IFdbStoredProcedures, IDisposable
    {
        /// <summary>
        /// Runs spu_CreateNetDeviceValues with the given XML and returns its integer status output
        /// as a Status. It keeps whatever CommandType the shared command already has; in this code
        /// only GetItemIdFromReference and WriteDataSetParms set it.
        /// </summary>
        private Status CreateNetDeviceValues(string xml)
        {
            m_sqlCommand.CommandText = "spu_CreateNetDeviceValues";
            // Clearing is needed because the same command object still carries the parameters of
            // whichever call ran before, and those would be sent to this procedure too.
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = xml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@status", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();

            // The boxed output is an int, so it has to be unboxed as int before it is narrowed to
            // UInt16 and then Status; casting the object straight to UInt16 would throw
            // InvalidCastException.
            return (Status)(UInt16)(int)m_sqlCommand.Parameters["@status"].Value;
        }

		/// <summary>
		/// Asks spu_GarvevexFindItem for the GUID of an item already present in the current
		/// session, matched by its reference string. BuildObjectXml calls it when a dotted parent
		/// reference is not among the items generated in the current call.
		/// </summary>
		Guid GetItemIdFromReference(string currentRef)
		{
			m_sqlCommand.CommandText = "spu_GarvevexFindItem";
			m_sqlCommand.CommandType = CommandType.StoredProcedure;
			m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = this.sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@reference", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = currentRef;

			m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", System.Data.SqlDbType.UniqueIdentifier);
			m_sqlParameter.Direction = ParameterDirection.Output;
			m_sqlCommand.ExecuteScalar();

			// m_sqlParameter still points at @itemId because it was assigned last, so its Value
			// holds the output once the command has executed.
			return (Guid)m_sqlParameter.Value;
		}

        /// <summary>
        /// Overload for callers that do not need the net device item id; the out value is
        /// discarded.
        /// </summary>
        public string BuildObjectXml(XmlNodeList objects, string itemId, string parentId)
        {
            string netDeviceItemId = string.Empty;
            return BuildObjectXml(objects, itemId, parentId, out netDeviceItemId);
        }

        /// <summary>
        /// Emits an items document with one item per object node, carrying r (the ref), c (the
        /// class id), m and n (the two halves of classVersion), an optional p (parent GUID) and i
        /// (the item GUID). It also writes the GUID back into the node's itemId attribute. Nodes
        /// must come parent-first, because parents are searched only among earlier nodes of the
        /// same list, or through the database for dotted references.
        /// </summary>
        public string BuildObjectXml(XmlNodeList objects, string itemId, string parentId, out string netDeviceItemId)
        {
            // refArrayList and idArrayList are parallel: entry j holds a reference and the GUID
            // generated for it. size is their shared length and the starting point of the backward
            // parent search.
            ArrayList refArrayList = new ArrayList();
            ArrayList idArrayList = new ArrayList();
            int size = 0;

            string currentRef;
            // parentRef and parentItemId cache the most recently resolved parent, so consecutive
            // siblings reuse it without searching. The empty starting values make the first dotted
            // child search.
            string parentRef = "";
            Guid parentItemId = Guid.Empty;
            Guid currentItemId;
            Char[] separator = { '.' };
            string[] splitClassData;

            StringWriter strWriter = new StringWriter();
            XmlTextWriter xmlWriter = new XmlTextWriter(strWriter);

            netDeviceItemId = null;

            xmlWriter.WriteStartElement("items");
            foreach (XmlNode node in objects)
            {
                // Every node needs ref, classid and classVersion attributes; if one is missing the
                // indexer returns null and the Value access throws.
                currentRef = node.Attributes["ref"].Value;
                xmlWriter.WriteStartElement("item");
                xmlWriter.WriteAttributeString("r", currentRef);
                int classId = int.Parse(node.Attributes["classid"].Value);

                // A fresh GUID is made per node; a root node may swap it for the caller's itemId
                // further down.
                currentItemId = Guid.NewGuid();
                // Nodes with class id 526 through 531 inclusive still get an item and a GUID but
                // are not recorded. They can therefore never be found by the backward search, and
                // a dotted child of such a node falls through to the database lookup.
                if (classId < 526 || classId > 531)
                {
                    refArrayList.Add(currentRef);
                    idArrayList.Add(currentItemId);
                    size++;
                }
                xmlWriter.WriteAttributeString("c", node.Attributes["classid"].Value);

                string tmpClassData = node.Attributes["classVersion"].Value;
                // Splitting into at most two parts keeps everything after the first period in n,
                // so "2.10.3" gives m "2" and n "10.3". A version without a period yields one
                // part, and the index 1 access throws.
                splitClassData = tmpClassData.Split(separator, 2);

                xmlWriter.WriteAttributeString("m", splitClassData[0]);
                xmlWriter.WriteAttributeString("n", splitClassData[1]);

                // Dotted references are checked first. Only a reference with no period is examined
                // for a slash, and one with neither separator is treated as a root.
                int pos = currentRef.LastIndexOf(".");
                if (pos != -1)
                {
                    // Remove drops the last segment, so "A.B.C" gives the parent reference "A.B".
                    string s = currentRef.Remove(pos, currentRef.Length - pos);
                    // Trace for refs "A", "A.B", "A.B.C", "A.D": the parent of "A.B" is "A", which
                    // equals the cached parentRef, so p is A's id. The parent of "A.B.C" is "A.B",
                    // which differs, so the search finds it at index 1. The parent of "A.D" is
                    // "A", which differs from the cached "A.B", so the search walks back through
                    // indexes 2 and 1 and stops at 0.
                    if (s == parentRef)
                    {
                        xmlWriter.WriteAttributeString("p", parentItemId.ToString());
                    }
                    else
                    {
                        parentRef = s;
                        //traverse backwards to find the parent
                        int j = size - 1;
                        // The search runs from newest to oldest, so if a reference repeats, the
                        // latest item with that reference wins. j ends at -1 when nothing matches.
                        for (; j != -1; j--)
                        {
                            if ((string)refArrayList[j] == parentRef)
                                break;
                        }
                        if (j != -1)
                        {
                            parentItemId = (Guid)idArrayList[j];
                            xmlWriter.WriteAttributeString("p", parentItemId.ToString());
                        }
                        else
                        {
                            // A parent not generated in this call is fetched from the session's
                            // existing items. The result is cached in parentItemId for the
                            // siblings that follow.
                            parentItemId = GetItemIdFromReference(parentRef);
                            xmlWriter.WriteAttributeString("p", parentItemId.ToString());
                        }
                    }
                }
                else
                {
                    pos = currentRef.LastIndexOf("/");
                    if (pos != -1)
                    {
                        string s = currentRef.Remove(pos, currentRef.Length - pos);
                        if (s == parentRef)
                        {
                            xmlWriter.WriteAttributeString("p", parentItemId.ToString());
                        }
                        else
                        {
                            parentRef = s;
                            //traverse backwards to find the parent
                            int j = size - 1;
                            for (; j != -1; j--)
                            {
                                if ((string)refArrayList[j] == parentRef)
                                    break;
                            }
                            // Unlike the dotted case, a slash parent that isn't found gets no
                            // database lookup and no p attribute. A later sibling with the same
                            // parent also gets no p.
                            if (j != -1)
                            {
                                parentItemId = (Guid)idArrayList[j];
                                xmlWriter.WriteAttributeString("p", parentItemId.ToString());
                            }
                            else
                            {
                                // Setting parentRef to null keeps the stale parentItemId, which
                                // still holds an earlier parent, from being written for the next
                                // sibling, because no reference equals null.
                                parentRef = null;
                            }
                        }

                    }
                    else
                    {
                        // A reference with no separator is a root. It becomes the cached parent,
                        // so its direct dotted children resolve without a search.
                        parentRef = currentRef;
                        if (itemId != null)
                        {
                            // The caller's itemId replaces the generated GUID, both for the i
                            // attribute and in entry 0 of idArrayList, which holds the first
                            // recorded node's GUID. new Guid throws FormatException if itemId is
                            // not a GUID string.
                            currentItemId = new Guid(itemId);
                            idArrayList[0] = currentItemId;
                        }

                        // Only a root takes the caller's parentId, and it is written as given,
                        // without being parsed.
                        if (parentId != null)
                            xmlWriter.WriteAttributeString("p", parentId);

                        parentItemId = currentItemId;
                    }
                }

                // The same GUID goes to the output i attribute and to the input node's itemId
                // attribute. BuildValueXml reads itemId from these nodes, so it must run after
                // this method on the same node list.
                xmlWriter.WriteAttributeString("i", currentItemId.ToString());
                ((System.Xml.XmlElement)node).SetAttribute("itemId", currentItemId.ToString());

                // If several nodes have class id 627, 632, 254 or 910, the last one seen wins.
                // netDeviceItemId stays null when none of them occurs.
                switch (classId)
                {
                    case 627:
                    case 632:
                    case 254:
                    case 910:
                        netDeviceItemId = currentItemId.ToString();
                        break;

                    default:
                        break;
                }

                xmlWriter.WriteEndElement();
            }
            xmlWriter.WriteEndElement();

            return strWriter.ToString();
        }

        /// <summary>
        /// Builds a vs document of value rows from each object's property children. When
        /// simulationXml is not null, it also builds a SimulationValues document from the
        /// simulationProperty children and returns it through simulationXml. Each node must already
        /// carry the itemId attribute written by BuildObjectXml. The incoming simulationXml is only
        /// tested for null; its text is replaced, never read.
        /// </summary>
        public string BuildValueXml(XmlNodeList objects, XmlNamespaceManager nsmgr, ref string simulationXml)
        {
            // The attribute table is built over the shared command, so its lookups run on the same
            // SqlCommand as the stored procedure calls.
            FdbAttributeTable attrTable = new FdbAttributeTable(this.m_sqlCommand);
            StringWriter strWriter = new StringWriter();
            XmlTextWriter xmlWriter = new XmlTextWriter(strWriter);

            xmlWriter.WriteStartElement("vs");

            StringWriter strWriterSimulation = new StringWriter();
            XmlTextWriter xmlWriterSimulation = new XmlTextWriter(strWriterSimulation);

            xmlWriterSimulation.WriteStartElement("SimulationValues");
            xmlWriterSimulation.WriteAttributeString("SessionId", this.sessionId.ToString());

            foreach (XmlNode node in objects)
            {
                string currentItemId = node.Attributes["itemId"].Value;
                string classId = node.Attributes["classid"].Value;

                string versionString = node.Attributes["classVersion"].Value;
                // "3.1" puts the period at position 1, giving major 3 and minor 1. "03.01" also
                // gives 3 and 1, so the ToString calls below pass normalized numbers to GetIds. A
                // part above 255 makes byte.Parse throw OverflowException, and a version with no
                // period makes Substring throw.
                int nMajorVersionStringLen = versionString.IndexOf(".", 0);
                byte nMajorVersion = byte.Parse(versionString.Substring(0, nMajorVersionStringLen));
                byte nMinorVersion = byte.Parse(versionString.Substring(nMajorVersionStringLen + 1));

                // The jalberio prefix must be registered in nsmgr, otherwise SelectNodes throws an
                // XPathException.
                XmlNodeList attributeList = node.SelectNodes("jalberio:property", nsmgr);

                foreach (XmlNode attrNode in attributeList)
                {
                    string attr = attrNode.Attributes["id"].Value;

                    try
                    {
                        // A null result means the attribute has no ids for this class version, and
                        // the property is skipped with no output.
                        Guid[] attrIds = attrTable.GetIds(classId, nMajorVersion.ToString(), nMinorVersion.ToString(), attr);

                        if (attrIds == null)
                        {
                            continue;
                        }

                        // The property's first child's first child is the typed value element,
                        // such as float or struct. The call starts with index 0 and simple true,
                        // so a plain value uses attrIds[0].
                        FdbCreateValue(attrNode.FirstChild.FirstChild, currentItemId, classId, attr, true, attrIds, xmlWriter, 0);


                    }
                    catch (System.ApplicationException ex)
                    {
                        // Only ApplicationException is logged and skipped. FdbCreateValue throws
                        // plain Exception for an index past the end of attrIds or for an unknown
                        // type, and those propagate out of this method.
                        Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, node.Attributes["ref"].Value + " has an unsupported attribute in the CAF.\n" + ex.ToString(), className, "CreateSystemFromCIF");
                    }
                    ArrayIndex = -1; // reset the array index if CreateValue left it at some array index < number of Elements.
                }

                if (simulationXml != null)
                {
                    XmlNodeList simulationValueList = node.SelectNodes("jalberio:simulationProperty", nsmgr);

                    foreach (XmlNode attrNode in simulationValueList)
                    {
                        string attrName = attrNode.Attributes["id"].Value;

                        Guid[] attrIds;

                        try
                        {
                            attrIds = attrTable.GetIds(classId, nMajorVersion.ToString(), nMinorVersion.ToString(), attrName);

                            if (attrIds == null)
                            {
                                continue;
                            }

                        }
                        catch (System.ApplicationException ex)
                        {
                            Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, node.Attributes["ref"].Value + " has a simulation value for an unsupported attribute in the CAF.\n" + ex.ToString(), className, "CreateSystemFromCIF");
                            // Unlike the property loop, this lookup needs its own continue,
                            // because the value writing comes after the try block.
                            continue;
                        }

                        xmlWriterSimulation.WriteStartElement("Value");

                        xmlWriterSimulation.WriteElementString("ItemId", currentItemId);

                        // Only the first attribute id is used, so a simulation value is written as
                        // a single scalar row.
                        xmlWriterSimulation.WriteElementString("AttributeId",attrIds[0].ToString());

                        // The layout matches the properties: the typed value element is the first
                        // child of the first child.
                        XmlNode valueNode = attrNode.FirstChild.FirstChild;
                        string value;
                        
                        switch (valueNode.Name)
                        {
                            case "float":
                                value = valueNode.InnerText;
                                // Parsing and rewriting in "E" format normalizes the text; for
                                // example, "12.5" becomes "1.250000E+001" when the culture uses a
                                // period as its decimal separator.
                                float val = float.Parse( value, CCTConfiguration.DefaultCulture);
                                xmlWriterSimulation.WriteElementString("ValueFloat", val.ToString( "E", CCTConfiguration.DefaultCulture));
                                break;

                            case "enum":
                                xmlWriterSimulation.WriteElementString("EnumSetId", valueNode.Attributes["set"].Value);
                                xmlWriterSimulation.WriteElementString("EnumMemberId", valueNode.InnerText);
                                break;
                            
                            case "boolean":
                                // ToLower makes "True" and "TRUE" count as true, and "1" is the
                                // only other accepted spelling. Anything else, such as "yes",
                                // gives 0.
                                if (valueNode.InnerText.ToLower() == "true" || valueNode.InnerText == "1")
                                {
                                    xmlWriterSimulation.WriteElementString("ValueBit", "1");
                                }
                                else
                                {
                                    xmlWriterSimulation.WriteElementString("ValueBit", "0");
                                }
                                break;
                            default:
                                // This throw sits outside the try, so an unsupported simulation
                                // type ends the whole build instead of being logged.
                                throw new System.ApplicationException("A value of type " + valueNode.Name + " cannot be written as a Simulation Value.");
                        }

                        xmlWriterSimulation.WriteEndElement();
                    }
                }
            }
            xmlWriter.WriteEndElement();

            // When simulationXml is null, the simulation writer's root element is never closed and
            // its text is dropped.
            if (simulationXml != null)
            {
                xmlWriterSimulation.WriteEndElement();
                simulationXml = strWriterSimulation.ToString();
            }

            return strWriter.ToString();
        }

        /// <summary>
        /// Runs spu_CreateGarvevexUploadItems for the item XML in the given system, parsing system
        /// as a GUID string such as the one OpenCIFSystem returns. An empty status string means
        /// success; any other text is traced and turned into an exception.
        /// </summary>
        private void CreateGarvevexItemsAndFQR(string xml, string system)
        {
            m_sqlCommand.CommandText = "spu_CreateGarvevexUploadItems";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = xml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemId", System.Data.SqlDbType.UniqueIdentifier);
            // new Guid throws FormatException for a string that is not a GUID, before anything is
            // sent to the database.
            m_sqlParameter.Value = new Guid(system);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@status", System.Data.SqlDbType.NVarChar, 512);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();

            string msg = (string)m_sqlCommand.Parameters["@status"].Value;
            if (msg != "")
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "spu_CreateGarvevexUploadItems error: " + msg, className, "CIFtoSystem");
                throw new System.Exception("data base item creation error");
            }
        }

        /// <summary>
        /// Uses the same status protocol as CreateGarvevexItemsAndFQR, for spu_CreateNetDeviceItems
        /// and without session or system parameters.
        /// </summary>
        private void CreateNetDeviceItems(string xml)
        {
            m_sqlCommand.CommandText = "spu_CreateNetDeviceItems";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = xml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@status", System.Data.SqlDbType.NVarChar, 512);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();

            string msg = (string)m_sqlCommand.Parameters["@status"].Value;
            if (msg != "")
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "spu_CreateNetDeviceItems error: " + msg, className, "CreateNetDeviceItems");
                throw new System.Exception("data base item creation error");
            }
        }

        /// <summary>
        /// Sends the enum member name of versionType to spu_GetVersion and returns the version text
        /// it outputs.
        /// </summary>
        internal string GetVersionFromDatabase(FdbVersionType versionType)
        {
            m_sqlCommand.CommandText = "spu_GetVersion";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@VersionType", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = Convert.ToString(versionType);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@Version", System.Data.SqlDbType.NVarChar,512);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();
            // A DBNull output becomes an empty string, since DBNull.ToString returns String.Empty.
            return m_sqlCommand.Parameters["@Version"].Value.ToString();
        }
        /// <summary>
        /// Opens a system through spu_OpenCIFsystem and returns its new id as a hyphenated GUID
        /// string. That is the form new Guid parses back in CreateGarvevexItemsAndFQR and
        /// CreateMappingAssemblies.
        /// </summary>
        private string OpenCIFSystem(string systemName, Int32 systemType, Int32 systemConf, Int32 unit, Int32 locale)
        {
            m_sqlCommand.CommandText = "spu_OpenCIFsystem";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@SessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemName", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = systemName;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemType", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = systemType;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemConfiguration", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = systemConf;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemOfUnit", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = unit;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@LocaleId", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = locale;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            return ((Guid)m_sqlCommand.Parameters["@SystemId"].Value).ToString();
        }

        /// <summary>
        /// Works like CreateNetDeviceValues but runs spu_CreateGarvevexUploadValues; the integer
        /// status is narrowed the same way.
        /// </summary>
        private Status CreateGarvevexValues(string xml)
        {
            m_sqlCommand.CommandText = "spu_CreateGarvevexUploadValues";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = xml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@status", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();

            return (Status)(UInt16)(int)m_sqlCommand.Parameters["@status"].Value;
        }

        /// <summary>
        /// Sends the item XML and the value XML in one call to spu_ImportGarvevexObjects, under the
        /// given top item and parent. Both ids must be GUID strings. A DBNull or empty error
        /// message means success; any other message is traced and thrown.
        /// </summary>
        private void CreateGarvevexItemsAndValues(string topItemId, string parentId, uint bacnetInstance,
                string objectXml, string valueXml)
        {
            string msg = "";
            m_sqlCommand.CommandText = "spu_ImportGarvevexObjects";
            m_sqlCommand.Parameters.Clear();

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@sItemId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(topItemId);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputBacoid", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = bacnetInstance;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@parentId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(parentId);

            m_sqlParameter = m_sqlCommand.Parameters.Add("@objectXml", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = objectXml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@valueXML", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = valueXml;

            m_sqlParameter = m_sqlCommand.Parameters.Add("@ErrorMessage", System.Data.SqlDbType.NVarChar, 512);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();

            // The DBNull check lets the procedure signal success by leaving the output unset,
            // which the plain string cast would otherwise reject.
            if (m_sqlCommand.Parameters["@ErrorMessage"].Value != DBNull.Value)
            {
                msg = (string)m_sqlCommand.Parameters["@ErrorMessage"].Value;
            }

            if (msg != "")
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "spu_ImportGarvevexObjects error: " + msg, className, "ImportObjects");
                throw new System.Exception("Data base import objects creation error: " + msg);
            }
        }

        /// <summary>
        /// Runs spu_FileOpenAddAssemblies for a system and the session and copies its four outputs
        /// into the ref arguments. An output that comes back DBNull leaves the caller's value
        /// unchanged, so callers should set the ref arguments to their defaults beforehand.
        /// </summary>
        private void CreateMappingAssemblies(string system,
                                        ref bool advancedController,
                                        ref string controllerModelName,
                                        ref int macAddress,
                                        ref int bacnetInstance)
        {
            string msg = "";
            m_sqlCommand.CommandText = "spu_FileOpenAddAssemblies";
            m_sqlCommand.Parameters.Clear();

            // input params
            m_sqlCommand.Parameters.Add("@SystemId", System.Data.SqlDbType.UniqueIdentifier).Value = new Guid(system);
            m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier).Value = this.sessionId;

            // output params
            m_sqlCommand.Parameters.Add("@IsAdvancedController", System.Data.SqlDbType.Bit).Direction = ParameterDirection.Output;
            m_sqlCommand.Parameters.Add("@ControllerModelName", System.Data.SqlDbType.NVarChar, 400).Direction = ParameterDirection.Output;
            m_sqlCommand.Parameters.Add("@FCBusDeviceMACAddress", System.Data.SqlDbType.Int).Direction = ParameterDirection.Output;
            m_sqlCommand.Parameters.Add("@BACnetInstance", System.Data.SqlDbType.Int).Direction = ParameterDirection.Output;
            m_sqlCommand.Parameters.Add("@ErrorMessage", System.Data.SqlDbType.NVarChar, 512).Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // The outputs are copied before the error check, so even when the method throws, the
            // ref arguments already hold whatever the procedure returned.
            if (m_sqlCommand.Parameters["@IsAdvancedController"].Value != DBNull.Value)
            {
                advancedController = (bool)m_sqlCommand.Parameters["@IsAdvancedController"].Value;
            }

            if (m_sqlCommand.Parameters["@ControllerModelName"].Value != DBNull.Value)
            {
                controllerModelName = (string)m_sqlCommand.Parameters["@ControllerModelName"].Value;
            }

            if (m_sqlCommand.Parameters["@FCBusDeviceMACAddress"].Value != DBNull.Value)
            {
                macAddress = (int)m_sqlCommand.Parameters["@FCBusDeviceMACAddress"].Value;
            }

            if (m_sqlCommand.Parameters["@BACnetInstance"].Value != DBNull.Value)
            {
                bacnetInstance = (int)m_sqlCommand.Parameters["@BACnetInstance"].Value;
            }

            if (m_sqlCommand.Parameters["@ErrorMessage"].Value != DBNull.Value)
            {
                msg = (string)m_sqlCommand.Parameters["@ErrorMessage"].Value;
            }

            if (msg != "")
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "spu_FileOpenAddAssemblies error: " + msg, className, "CIFtoSystem");
                throw new System.Exception("Data base point mapping assembly creation error: " + msg);
            }
        }

        /// <summary>
        /// Writes one or more v elements for a typed value element and returns the attribute-id
        /// index the caller should continue from. Scalars write one v; listof, array and struct
        /// write a v for themselves and then recurse into their children; structElement writes
        /// nothing and recurses into its one child. index selects the attrIds entry for each v and
        /// advances only when simple is false, which becomes the case once a container is met.
        /// </summary>
        internal int FdbCreateValue(XmlNode xmlNode, string itemid, string classid, string attr, bool simple,
                                                        Guid[] attrIds, XmlTextWriter xmlWriter, int index)
        {
            Guid attrId;
            string dataType = xmlNode.Name;
            // GetDataTypeId maps the element name to the type id written as t, and
            // dataTypes["attrref"] is compared against that id below.
            int dataTypeId = GetDataTypeId(dataType);
            if (dataType != "structElement")// those elements don't have corresponding node, so we don't increment the index
            {
                // ArrayIndex is -1 outside arrays and is set to 0 by an array or list, so its
                // first element is numbered 1 and the next 2. Nested containers keep counting on
                // the same field until BuildValueXml resets it.
                if (ArrayIndex != -1)
                { 
                    ArrayIndex++; // we apply it to the elements of array only
                }
              
                xmlWriter.WriteStartElement("v");
                xmlWriter.WriteAttributeString("i", itemid);

                if (dataTypeId != dataTypes["attrref"]) // attrref is a special case - a reference to an attribute of an object,
                {                                       // so it changes the grammar (itemId becomes another attribute, not just parent's)
                    if (attr.Equals("23") ||
                        attr.Equals("38") ||
                        attr.Equals("1907"))			 // in these three cases the node 's'
                    {														     // can store enums with fields that 
                        string value = dataTypeId == 32 ? "29" : dataTypeId.ToString();			// can't be parsed later to create the
                        xmlWriter.WriteAttributeString("t", value);					// actual enum struct, therefore we should pass
					}																// a list reference to it (likeit was at 5.6)
					else
					{
                        xmlWriter.WriteAttributeString("t", dataTypeId.ToString());  // all other cases data type is data type
                    }
                }

                try
                {
                    // An index past the end of attrIds, which happens when the value has more
                    // nested entries than ids, is rewrapped as a plain Exception that names the
                    // class and attribute.
                    attrId = attrIds[index];
                }
                catch (Exception e)
                {
                    throw new Exception(string.Format("writing to a non configurable and archivable attribute class id = {0} attribute = {1}; {2}", classid, attr, e.ToString()));
                }

                xmlWriter.WriteAttributeString("a", attrId.ToString());
            }

            // Each case except structElement closes the v element opened above, after
            // writeValueMisc has added the level and array position and advanced index.
            switch (dataType)
            {
                case "null":
                    {
                        xmlWriter.WriteAttributeString("int", xmlNode.InnerText);
                        index = writeValueMisc(index, simple, xmlWriter);
                        xmlWriter.WriteEndElement();
                        break;
                    }
                // Same boolean rule as the simulation values: "true" in any letter case or "1"
                // gives 1, and everything else gives 0.
                case "boolean":
                    if (xmlNode.InnerText.ToLower() == "true" || xmlNode.InnerText == "1")
                    {
                        xmlWriter.WriteAttributeString("b", "1");
                    }
                    else
                    {
                        xmlWriter.WriteAttributeString("b", "0");
                    }
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                case "long":
                case "unsignedByte":
                case "short":
                case "oid":
                case "unsignedShort":
                    xmlWriter.WriteAttributeString("int", xmlNode.InnerText);
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                // BACoid values also need an id attribute on the element; without it the Value
                // access throws.
                case "BACoid":
                    xmlWriter.WriteAttributeString("int", xmlNode.InnerText);
                    xmlWriter.WriteAttributeString("s", xmlNode.Attributes["id"].Value);
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                case "float":
                case "double":
                    xmlWriter.WriteAttributeString("f", xmlNode.InnerText);
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                case "bits":
                    xmlWriter.WriteAttributeString("s", xmlNode.InnerText);
                    // A missing set attribute is written as -9999 rather than left out, so e is
                    // always present for bits and for enum.
                    if (xmlNode.Attributes["set"] != null)
                    {
                        xmlWriter.WriteAttributeString("e", xmlNode.Attributes["set"].Value);
                    }
                    else
                    {
                        xmlWriter.WriteAttributeString("e", "-9999");
                    }
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                case "objref":
                case "string":
                case "date":
                case "time":
                case "unsignedLong":
                    xmlWriter.WriteAttributeString("s", xmlNode.InnerText);
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                case "enum":
                    xmlWriter.WriteAttributeString("m", xmlNode.InnerText);
                    if (xmlNode.Attributes["set"] != null)
                    {
                        xmlWriter.WriteAttributeString("e", xmlNode.Attributes["set"].Value);
                    }
                    else
                    {
                        xmlWriter.WriteAttributeString("e", "-9999");
                    }
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                case "hexBinary":
                    // For these three attributes the hex text is kept as it is. For every other
                    // attribute it must parse as a GUID and is rewritten in lower-case hyphenated
                    // form, so "00112233445566778899AABBCCDDEEFF" becomes
                    // "00112233-4455-6677-8899-aabbccddeeff".
                    if (attr.Equals("23") ||
                        attr.Equals("38") ||
                        attr.Equals("1907"))
                        xmlWriter.WriteAttributeString("s", xmlNode.InnerText);
                    else
                        xmlWriter.WriteAttributeString("g", new Guid(xmlNode.InnerText).ToString());
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                case "listof":
                case "array":
                    // level rises before the container's own v is written, so the container and
                    // its direct children share the raised level. The finally block restores it
                    // even when a child throws.
                    level++;
                    try
                    {
                    simple = false;
                    // newIndex is the index just after the container's own row, and every child
                    // starts from it, so all elements of an array or list write against the same
                    // attrIds entry. Trace: an array at index 0 uses attrIds[0], each element uses
                    // attrIds[1] and returns 2, and that becomes the result. An empty array
                    // returns the incoming index unchanged.
                    int newIndex = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    if (ArrayIndex == -1)	// array or list within an array or struct gets it's first index
                    {
                        ArrayIndex = 0;
                    }
                    XmlNode child = xmlNode.FirstChild;
                    while (child != null)
                    {
                        index = FdbCreateValue(child, itemid, classid, attr, simple, attrIds, xmlWriter, newIndex);
                        child = child.NextSibling;
                    }
                    }
                    finally
                    {
                        level--;
                    }
                    break;
                case "struct":
                    level++;
                    try
                    {
                    simple = false;
                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    XmlNode structFirstChild = xmlNode.FirstChild;
                    while (structFirstChild != null)
                    {
                        // Unlike arrays, struct members chain the running index, so each member
                        // takes the next attribute id. Trace: a struct at index 0 uses attrIds[0]
                        // and moves to 1; its first member uses attrIds[1] and returns 2; its
                        // second uses attrIds[2] and returns 3.
                        index = FdbCreateValue(structFirstChild, itemid, classid, attr, simple, attrIds, xmlWriter, index);
                        structFirstChild = structFirstChild.NextSibling;
                    }
                    }
                    finally
                    {
                        level--;
                    }
                    break;
                case "structElement":
                    // structElement only wraps a member, so it passes simple, index and ArrayIndex
                    // to its first child unchanged.
                    index = FdbCreateValue(xmlNode.FirstChild, itemid, classid, attr, simple, attrIds, xmlWriter, index);
                    break;
                case "attrref":
                    string tmpBACoid = string.Empty;
                    string tmpAddress = string.Empty;
                    string tmpDevBACoid = string.Empty;
                    string tmpId = string.Empty;

                    foreach (XmlAttribute attribute in xmlNode.Attributes)
                    {
                        switch (attribute.Name)
                        {
                            case "id":
                                tmpId = attribute.Value;
                                break;

                            case "BACoid":
                                dataTypeId = BACOID_ATTRIBUTE_REFERENCE_DATA_TYPE;
                                tmpBACoid = attribute.Value;
                                break;

                            case "address":
                                tmpAddress = attribute.Value;
                                break;

                            case "devBACoid":
                                tmpDevBACoid = attribute.Value;
                                break;
                        }
                    }

                    // With a BACoid attribute, s holds id, BACoid, address and devBACoid joined by
                    // periods, with empty parts for missing attributes; id "5" and BACoid "7"
                    // alone give "5.7..". Without it, the element text goes into s and its id
                    // attribute into int.
                    if (dataTypeId == BACOID_ATTRIBUTE_REFERENCE_DATA_TYPE)
                    {
                        xmlWriter.WriteAttributeString("s", tmpId + "." + tmpBACoid + "." + tmpAddress + "." + tmpDevBACoid);
                    }
                    else
                    {
                        xmlWriter.WriteAttributeString("s", xmlNode.InnerText);
                        xmlWriter.WriteAttributeString("int", xmlNode.Attributes["id"].Value);
                    }

                    // t is written here rather than in the header above because a BACoid attribute
                    // changes the type id to BACOID_ATTRIBUTE_REFERENCE_DATA_TYPE.
                    xmlWriter.WriteAttributeString("t", dataTypeId.ToString());

                    index = writeValueMisc(index, simple, xmlWriter);
                    xmlWriter.WriteEndElement();
                    break;
                default:
                    // Any element name not listed above, including one GetDataTypeId accepted,
                    // ends the value build with this exception.
                    throw new System.Exception("Invalid data type = " + dataType);
            }
            return index;
        }
        /// <summary>
        /// Adds the trailing attributes that every v element shares: x is the current nesting
        /// level, and ax is the array position while ArrayIndex is active. It returns index plus
        /// one for rows inside a container and index unchanged for a simple value, which is how
        /// FdbCreateValue steps through attrIds.
        /// </summary>
        private int writeValueMisc(int index, bool simple, XmlTextWriter xmlWriter)
        {
            xmlWriter.WriteAttributeString("x", level.ToString());
            if (ArrayIndex != -1)
            {
                xmlWriter.WriteAttributeString("ax", ArrayIndex.ToString());
            }
            if (simple == false)
            {
                index++;
            }
            return index;
        }
         
        /// <summary>
        /// Points the data adapter's InsertCommand at the shared command and maps each
        /// spu_GarvevexCreateItemValue parameter to the DataTable column of the same name, so an
        /// adapter update runs the procedure once per added row. InsertCommand is the same object
        /// as m_sqlCommand, so any other method here that runs before the update clears these
        /// parameters and changes the procedure name. This method must then be called again.
        /// </summary>
        public void WriteDataSetParms()
        {
            
            m_sqlCommand.Parameters.Clear();
			m_sqlCommand.CommandType=CommandType.StoredProcedure;
			m_sqlCommand.CommandText="spu_GarvevexCreateItemValue";
			this.dataAdapter.InsertCommand = m_sqlCommand;
			
			SqlParameter parameter = dataAdapter.InsertCommand.Parameters.Add("@ValueId",SqlDbType.UniqueIdentifier);
			parameter.SourceColumn="ValueId";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@DescribedObjectId",SqlDbType.UniqueIdentifier);
			parameter.SourceColumn="DescribedObjectId";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@DescribedObjectTypeId",SqlDbType.NChar);
			parameter.SourceColumn="DescribedObjectTypeId";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@AttributeId",SqlDbType.UniqueIdentifier);
			parameter.SourceColumn="AttributeId";
			
			parameter= dataAdapter.InsertCommand.Parameters.Add("@ValueBit",SqlDbType.Bit);
			parameter.SourceColumn="ValueBit";
			
			parameter= dataAdapter.InsertCommand.Parameters.Add("@ValueDateTime",SqlDbType.DateTime);
			parameter.SourceColumn="ValueDateTime";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@ValueFloat",SqlDbType.Float);
			parameter.SourceColumn="ValueFloat";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@ValueGUID",SqlDbType.UniqueIdentifier);
			parameter.SourceColumn="ValueGUID";

			parameter = dataAdapter.InsertCommand.Parameters.Add("@ValueInteger",SqlDbType.Int);
			parameter.SourceColumn="ValueInteger";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@ValueString",SqlDbType.NVarChar);
			parameter.SourceColumn="ValueString";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@ValueStringTCid",SqlDbType.UniqueIdentifier);
			parameter.SourceColumn="ValueStringTCid";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@EnumSetId",SqlDbType.Int);
			parameter.SourceColumn="EnumSetId";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@EnumMemberId",SqlDbType.Int);
			parameter.SourceColumn="EnumMemberId";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@swDataTypeId",SqlDbType.Int);
			parameter.SourceColumn="swDataTypeId";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@ArrayIndex",SqlDbType.Int);
			parameter.SourceColumn="ArrayIndex";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@LevelIndex",SqlDbType.Int);
			parameter.SourceColumn="LevelIndex";
			
			parameter = dataAdapter.InsertCommand.Parameters.Add("@SystemOfUnits", SqlDbType.Char);
			parameter.SourceColumn="SystemOfUnits";
            
        }       
    }
}
