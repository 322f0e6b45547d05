/*
 * Runs lookups, package and discovery listings, system removal, application-file import and
 * network-device updates, all through one shared SqlCommand. Each database method replaces the
 * command text and clears its parameters before binding its own, so calls must not overlap, and a
 * reader must be closed before the next call reuses the command. The XML methods bind the prefix
 * jalberio to the namespace of the document's first node and select the top-level object elements.
 * They pass those elements to BuildObjectXml and BuildValueXml, whose output feeds the item and
 * value procedures. CreateSystemFromCIF runs its whole import in one transaction that it commits
 * at the end, or rolls back on an early return or an exception.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using SolreTra.Garvevex.DataAccess.Packages;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using System.Linq;
using SolreTra.Garvevex.DataAccess.Fdb;
using System.Data.SqlTypes;
using SolreTra.StateMachineEngine;
using System.Xml;

using System.IO;
using TraceLevel = System.Diagnostics.TraceLevel;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    public partial class FdbStoredProcWrapper : IFdbStoredProcedures, IDisposable
    {
        #region public methods
        /// <summary>
        /// Gets an item id from a class id string and an instance number, read from an output
        /// parameter rather than from the scalar result. If the procedure leaves that output as
        /// DBNull, the cast to Guid in the return throws InvalidCastException.
        /// </summary>
        public Guid GetItemidFromBacoid(string bacnetClassid, int instance)
        {
            // CommandType is not set here, so this call uses whatever type the shared command
            // already holds.
            m_sqlCommand.CommandText = "spu_GetItemFromBacOid";
            // Clearing first drops the parameters that any earlier call left on the shared
            // command.
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@classid", SqlDbType.NVarChar);
            m_sqlParameter.Value = bacnetClassid;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@instance", SqlDbType.Int);
            m_sqlParameter.Value = instance;
            // m_sqlParameter ends up pointing at this output parameter, and the return statement
            // reads it after execution.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemid", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;
            // The scalar result is ignored. Output parameter values are only filled in once
            // execution completes.
            m_sqlCommand.ExecuteScalar();
            return (Guid)m_sqlParameter.Value;
        }

        /// <summary>
        /// Returns the class id for an item reference, or null when the procedure leaves the output
        /// as SQL NULL.
        /// </summary>
        public int? GetGarvevexClassId(string itemReference)
        {
            m_sqlCommand.CommandText = "spu_GetGarvevexClassId";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemReference", SqlDbType.NVarChar, 400);
            m_sqlParameter.Value = itemReference;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@classId", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();
            // Reading SqlValue as SqlInt32 keeps NULL apart through IsNull, so DBNull is never
            // cast to int.
            SqlInt32 output = (SqlInt32)m_sqlCommand.Parameters["@classId"].SqlValue;
            return output.IsNull ? (int?)null : output.Value;
        }

        /// <summary>
        /// Joins the first column of every returned row into one string in Note, separated by
        /// newlines. For example, rows "A" and "B" give "A\nB". With no rows, Note keeps the
        /// StatusResult default. An exception does not propagate: it sets Code to
        /// FDB_INTERNAL_DB_ERROR and puts the exception text in Note.
        /// </summary>
        public StatusResult GetAdvancedReferences(String itemReference)
        {
            m_sqlCommand.CommandText = "spu_GetAdvancedReferences";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ItemId", SqlDbType.NVarChar, 400);
            m_sqlParameter.Value = itemReference;
            StatusResult result = new StatusResult();
            // Reset to null so the finally block can tell whether ExecuteReader managed to open a
            // reader.
            myReader = null;

            try
            {
                myReader = m_sqlCommand.ExecuteReader();

                if (myReader.HasRows)
                {
                    // Starting from empty lets the loop use IsNullOrEmpty to decide whether a
                    // separator is needed.
                    result.Note = String.Empty;
                    while (myReader.Read())
                    {
                        // A newline goes before each value except while Note is still empty, so
                        // the result has no leading separator.
                        result.Note += (String.IsNullOrEmpty(result.Note) ? String.Empty : "\n") + myReader[0];
                    }
                }
            }
            catch (Exception e)
            {
                // The error is reported through the result, not traced.
                result.Code = Status.FDB_INTERNAL_DB_ERROR;
                result.Note = e.ToString();
            }
            finally
            {
                // Runs even when ExecuteReader threw, so myReader may still be null at this point.
                if (myReader != null)
                    myReader.Close();
            }

            return result;
        }

        /// <summary>
        /// Returns a DataSet named InstalledPackages with one table, Package, holding only the rows
        /// whose InstallState is "Installed". When no row qualifies, the table is still added, just
        /// empty.
        /// </summary>
        public DataSet GetInstalledPackages()
        {
            DataSet installedPackages = new DataSet("InstalledPackages");
            m_sqlCommand.CommandText = "spu_GetPackages";
            // Unlike the lookups above, this sets CommandType to StoredProcedure, and the shared
            // command keeps that setting for later calls.
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            DataTable packageTable = new DataTable("Package");
            // The reader is held both locally and in the shared myReader field. The using block
            // disposes it on exit, even when a read throws, which frees the command for the next
            // call.
            using (SqlDataReader reader = myReader = m_sqlCommand.ExecuteReader())
            {
                // Columns are added without a type, so each one is a string column, which matches
                // the ToString calls below.
                packageTable.Columns.Add("PackageName");
                packageTable.Columns.Add("Description");
                packageTable.Columns.Add("BuildNumber");
                packageTable.Columns.Add("BuildDateTime");
                packageTable.Columns.Add("PackageType");
                while (myReader.Read())
                {
                    // The comparison is exact and case-sensitive, so any other spelling or state
                    // is skipped.
                    if (myReader["InstallState"].ToString().Equals("Installed"))
                    {
                        // Values go in the order the columns were added. ToString turns a DBNull
                        // column into an empty string.
                        packageTable.Rows.Add(new object[] { myReader["PackageName"].ToString(), myReader["Description"].ToString(), myReader["BuildNumber"].ToString(), myReader["BuildDateTime"].ToString(), myReader["PackageType"].ToString() });
                    }
                }
            }
            installedPackages.Tables.Add(packageTable);
            return installedPackages;
        }

        /// <summary>
        /// Builds a command for the discovery-list service with four parameters: a status enum, the
        /// current local time, the current local date, and a list with one entry per row that the
        /// discovery procedure returns for deviceResultFilter.
        /// </summary>
        internal DataTypes.Command GetDiscoveredList(int deviceResultFilter)
        {
            // The array starts full of nulls, so each slot gets its own CommandParameter before
            // any value is set.
            CommandParameter[] parameters = new CommandParameter[4];
            for(int i=0;i<parameters.Length;i++)
            {
                parameters[i] = new DataTypes.CommandParameter();
            }
            parameters[0].Value = new CustomSerializableGarvevexEnum((ushort)statusflag.PRESENTVALUE);
            // Hour, minute, second and millisecond are each read from DateTime.Now and cast to
            // byte for GarvevexTime.
            parameters[1].Value = new GarvevexTime((byte)DateTime.Now.Hour, (byte)DateTime.Now.Minute, (byte)DateTime.Now.Second, (byte)DateTime.Now.Millisecond);
            // The year is stored as an offset from 1900, so a year of 2000 gives 100. DayOfWeek is
            // cast from the enum, where Sunday is 0.
            parameters[2].Value = new GarvevexDate((byte)(DateTime.Now.Year - 1900), (byte)DateTime.Now.Month, (byte)DateTime.Now.Day, (byte)DateTime.Now.DayOfWeek);

            ///// generate discovery result list
            m_sqlCommand.CommandText = "spu_GetDiscoveryList";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            // The filter is declared as tinyint even though the method takes an int.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@DeviceResultFilter", SqlDbType.TinyInt);
            m_sqlParameter.Value = deviceResultFilter;
            // The reader is opened before the try, so if ExecuteReader throws there is nothing to
            // close.
            SqlDataReader reader = this.m_sqlCommand.ExecuteReader();

            GarvevexList list = new GarvevexList();
            try
            {
            while (reader.Read())
            {
                // Each row becomes a nested list of ten values in a fixed position order. The
                // order is two trimmed strings, a uint, an enum from column 3, a fixed UNBALANCED
                // enum, a uint from column 4, an empty list, empty binary, a trimmed string from
                // column 5, and an object identifier from column 6.
                GarvevexList node = new GarvevexList();
                // GetString throws on a NULL column, so columns 0, 1 and 5 must hold values.
                node.Add(reader.GetString(0).Trim());
                node.Add(reader.GetString(1).Trim());
                // The int is cast to uint unchecked, so a negative value wraps; for example, -1
                // becomes 4294967295.
                node.Add((uint)reader.GetInt32(2));
                // The ushort cast keeps only the low 16 bits of the column value.
                node.Add(new CustomSerializableGarvevexEnum((ushort)reader.GetInt32(3)));
                node.Add(new CustomSerializableGarvevexEnum((ushort)ControllableState.UNBALANCED));
                node.Add((uint)reader.GetInt32(4));
                node.Add(new GarvevexListOf());
                node.Add(new GarvevexBinary());
                node.Add(reader.GetString(5).Trim());
                node.Add(new GarvevexBACoid((uint)reader.GetInt32(6)));

                list.Add(node);
            }
            }
            finally
            {
                // Closed even when a read throws, so the shared command is free again.
                reader.Close();
            }

            // The list is assigned last because it is only complete once the reader loop has
            // finished.
            parameters[3].Value = list;

            DataTypes.Command cmd = new DataTypes.Command();
            cmd.ID = (ushort)BasicServiceMgmtType.GET_DISCOVERY_LIST;
            cmd.Parameters = parameters;
            return cmd;
        }

        /// <summary>
        /// Removes the system whose Guid string is passed, tagging the call with this session's id.
        /// Failure comes back through an output message rather than an exception: any non-empty
        /// message is traced and returned as FDB_INTERNAL_DB_ERROR.
        /// </summary>
        public Status RemoveSystem(string system)
        {
            m_sqlCommand.CommandText = "spu_RemoveSystem";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = this.sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@Reference", SqlDbType.UniqueIdentifier);
            // new Guid throws before anything is sent if the string is null or not in Guid form.
            m_sqlParameter.Value = new Guid(system);
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ErrorMessage", SqlDbType.NVarChar, 128);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();
            object errorMessage = m_sqlCommand.Parameters["@ErrorMessage"].Value;
            // A DBNull output, which is what a NULL message arrives as, fails the is-check. DBNull
            // and an empty string both count as success.
            if (errorMessage is String && (String)errorMessage != "")
            {
                Trace.WriteLine(TraceLevel.Error, "spu_RemoveSystem error: " + (String)errorMessage, className, "RemoveSystem");
                return Status.FDB_INTERNAL_DB_ERROR;
            }

            return Status.FDC_SUCCESS;
        }

        /// <summary>
        /// get version informations.
        /// </summary>
        /// <param name="doc">input document</param>
        private static void GetVersionInfoFromDocument(XmlDocument doc, XmlNamespaceManager nsmgr, ref Byte acsVersion, ref Byte dmcsVersion, ref string standardVersion)
        {
            // Both byte versions are reset to 0 first, so a document without those properties
            // reports 0. standardVersion is only assigned when its property is found, so otherwise
            // it keeps the value the caller passed in.
            acsVersion = 0;
            dmcsVersion = 0;

            //
            // Quick version check.
            // Object 1 is the system object and defines which product version this DB is for.
            //
            XmlNodeList propertyNodeList = doc.SelectNodes(@"jalberio:objects/jalberio:object[1]/jalberio:property" +
                                                           " | " +
                                                           @"jalberio:objects/jalberio:object[@classid='575']/jalberio:property[@id='" + ((int)StandardProperties.standardVersion).ToString() + @"']", nsmgr);
            // The XPath union above selects every property of the first object plus the
            // standard-version property of the class 575 object. The switch then acts only on the
            // three ids it lists and ignores the rest.
            foreach (XmlNode propertyNode in propertyNodeList)
            {
                // Every selected property must carry a numeric id attribute. A missing one throws
                // NullReferenceException, and a non-numeric one throws FormatException.
                int id = int.Parse(propertyNode.Attributes["id"].Value);
                switch(id){
                    case (int)CAFProperty.alternateACSVersion:
                        // The value is the text of the property's first grandchild and must parse
                        // as a byte, 0 to 255.
                        acsVersion = Byte.Parse(propertyNode.FirstChild.FirstChild.InnerText);
                        break;
                    case (int)CAFProperty.alternateDMCSVersion:
                        dmcsVersion = Byte.Parse(propertyNode.FirstChild.FirstChild.InnerText);
                        break;
                    case (int) StandardProperties.standardVersion:
                        standardVersion = propertyNode.InnerText;
                        break;
                }
            }
        }

        /// <summary>
        /// Imports an application file as a new system inside one transaction and hands the system
        /// id and its top-level attributes back through the ref parameters. It checks the file's
        /// ACS, DMCS and standard versions against the running ones, loads the matching class
        /// cache, and repairs the document with CafDocumentFixer. It then creates the system, its
        /// items, values and simulation values, and builds mapping assemblies before committing.
        /// Every early failure rolls back and returns a code and note; any exception is reported as
        /// CONTROL_SEQ_INVALID.
        /// </summary>
        public StatusResult CreateSystemFromCIF(string file, ref string systemId, ref string systemName, ref int systemType, ref bool systemMapped, ref string controlSeqStandardVersionString,
            ref int locale, ref bool advancedController, ref string controllerModelName, ref int macAddress, ref int bacnetInstance, ref int cafFileFixes,
            ref Byte acsVersion, ref Byte dmcsVersion, ref UnprocessedXml jobInfo)
        {
            StatusResult result = new StatusResult(Status.FDC_SUCCESS);
            // This is the start tick for the cumulative timings traced near the end.
            long ticksStart = PerformanceTimer.CurrentTicks;

            // Cleared first so jobInfo stays empty unless the file contains a jobInfo element.
            jobInfo.Data = "";

            // The transaction is begun and handed to FDBSetTransaction before any database work in
            // this method.
            SqlTransaction transaction = FDBBeginTransaction();
            FDBSetTransaction(transaction);
            try
            {
                XmlDocument doc = new XmlDocument();

                // doc is passed in empty and only read afterwards, so UnzipCaf must fill it from
                // the file.
                CafFileUtilities.UnzipCaf(file, doc);
                //Load Ojob info
                XmlNode jobInfoNode = doc.SelectSingleNode("//jobInfo");
                // The //jobInfo search above has no prefix, so it only matches a jobInfo element
                // that has no namespace.
                if (jobInfoNode != null)
                {
                    jobInfo.Data = jobInfoNode.OuterXml;
                }
                XmlNamespaceManager nsmgr = new XmlNamespaceManager(doc.NameTable);
                // The "jalberio" prefix is bound to whatever namespace the document's first node
                // uses. All later XPath depends on that node being the root element and not a
                // declaration.
                nsmgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
                

                //check if database version is compatable with caf file
                GetVersionInfoFromDocument(doc, nsmgr, ref acsVersion, ref dmcsVersion, ref controlSeqStandardVersionString);
                // The file's ACS version may be lower than or equal to the running one, but the
                // DMCS versions must match after both are normalized. For example, running ACS 5
                // with a file at ACS 6 fails, while a file at ACS 4 passes this check.
                if (FdcStaticData.ACSVersion < acsVersion ||
                    !ReleaseModePackageInfo.NormalizeDmcsVersion(FdcStaticData.DMCSVersion).Equals(ReleaseModePackageInfo.NormalizeDmcsVersion(dmcsVersion)))
                {
                    result.Code = Status.FDC_VERSION_ERROR;
                    result.Note = "The CCT version is incompatible with the caf file version";
                    // Every early return rolls back itself, because the catch below only handles
                    // exceptions.
                    FDBRollbackTransaction(transaction);
                    return result;
                }

                //get control sequence object
                XmlNode csNode = doc.SelectSingleNode(@"jalberio:objects/jalberio:object[@classid='575']", nsmgr);
                // The class 575 object is required: its direct children are read further down as
                // the system's attributes.
                if (csNode == null)
                {
                    result.Code = Status.CONTROL_SEQ_INVALID;
                    result.Note = @" Missing Control Sequence - Invalid Application";
                    Trace.WriteLine(TraceLevel.Verbose, @"Control Sequence object does not exist", className, "CreateSystemFromCIF");
                    FDBRollbackTransaction(transaction);
                    return result;
                }

                Version controlSequenceStandardVersion = null;

                // An empty or missing standard version goes to the else branch and stops the
                // import.
                if (!string.IsNullOrEmpty(controlSeqStandardVersionString))
                {
                    string[] standardVersionElements = controlSeqStandardVersionString.Split(new char[] { '.' });
                    controlSequenceStandardVersion = new Version(int.Parse(standardVersionElements[0]), int.Parse(standardVersionElements[1]),
                        int.Parse(standardVersionElements[2]), int.Parse(standardVersionElements[3]));

                    //version must be an exact match to application version.
                    if (!FdcStaticData.DatabaseVersion.Equals(controlSequenceStandardVersion))
                    {
                        // Only a file with a higher major version, or the same major and a higher
                        // minor, is rejected. For example, running 3.1 rejects a 3.2 file but
                        // continues with 3.0, 2.9, or 3.1 with a different build or revision.
                        if (controlSequenceStandardVersion.Major > FdcStaticData.DatabaseVersion.Major ||
                            (controlSequenceStandardVersion.Major == FdcStaticData.DatabaseVersion.Major &&
                             controlSequenceStandardVersion.Minor > FdcStaticData.DatabaseVersion.Minor))
                        {
                            //the caf file version is higher than the CCT version.  We can not open the file nor can we convert it to a database version.
                            result.Code = Status.FDB_NEW_PACKAGE_WARNING;
                            result.Note = "CAF File Version " + controlSequenceStandardVersion.ToString() + " is greater than CCT version " +
                                FdcStaticData.DatabaseVersion.ToString() + ".  Cannot open CAF.";
                            Trace.WriteLine(TraceLevel.Warning, "CAF File Version " + controlSequenceStandardVersion.ToString() +
                                " is greater than CCT version " + FdcStaticData.DatabaseVersion.ToString() + ".  Cannot open CAF.", className, "CreateSystemFromCIF");
                            FDBRollbackTransaction(transaction);
                            return result;
                        }
                    }

                    //
                    // We know the version of the file, and need to load up the object cache that goes with it.
                    // Check to see if we have a cache for this version, and load it if we don't have it.
                    //
                    try
                    {
                        // The cache is loaded for the file's versions here, before
                        // FixObjectVersions reads ClassCacheManager.CurrentCache.Document.
                        ClassCacheManager.LoadCache(dmcsVersion, acsVersion, new ExtendedVersion(controlSequenceStandardVersion));
                    }
                    catch (Exception ex)
                    {
                        result.Code = Status.FDB_NEW_PACKAGE_WARNING;
                        // ToString(2) puts only major.minor into the message.
                        string msg = string.Format(@"Error Loading Class Cache for Application Version: {0}  ACS: {1}  DMCS: {2}.  Cannot open CAF. Exception: {3}",
                            controlSequenceStandardVersion.ToString(2), acsVersion, dmcsVersion, ex.Message);
                        result.Note = msg;
                        Trace.WriteLine(TraceLevel.Error, msg, className, "CreateSystemFromCIF");
                        FDBRollbackTransaction(transaction);
                        return result;
                    }
                }
                else
                {
                    result.Code = Status.FDB_NEW_PACKAGE_WARNING;
                    string msg = "CAF File Version not found.  Cannot open CAF.";
                    result.Note = msg;
                    Trace.WriteLine(TraceLevel.Error, msg, className, "CreateSystemFromCIF");
                    FDBRollbackTransaction(transaction);
                    return result;
                }
                        

                // get top level system attributes
                int deviceInstance = 0;
                // deviceInstance and startingNetwork stay 0 when the control sequence lacks those
                // properties. The ref outputs keep the caller's values in the same case.
                int startingNetwork = 0;
                XmlNodeList csChildren = csNode.ChildNodes;
                foreach (XmlNode prop in csChildren)
                {
                    // Every child of the control-sequence node must be an element with a numeric
                    // id attribute. Ids that are not listed are ignored.
                    int id = int.Parse(prop.Attributes["id"].Value);
                    switch (id)
                    {
                        case (int)ControlSequenceProperties.startingNetwork:
                            startingNetwork = int.Parse(prop.InnerText);
                            break;
                        case (int)ControlSequenceProperties.deviceInstance:
                            deviceInstance = int.Parse(prop.InnerText);
                            break;
                        case (int)ControlSequenceProperties.apStatus:
                            systemType = int.Parse(prop.InnerText);
                            break;
                        case (int)StandardProperties.description:
                            systemName = prop.InnerText;
                            break;
                        case (int)ControlSequenceProperties.apMapping:
                            // XmlConvert.ToBoolean accepts only "true", "false", "1" or "0" (with
                            // surrounding whitespace allowed) and throws on anything else.
                            systemMapped = XmlConvert.ToBoolean(prop.InnerText);
                            break;
                        case (int)ControlSequenceProperties.locale:
                            locale = int.Parse(prop.InnerText);
                            break;
                    }
                }

                // The fixer is built on doc, and items and values are built from doc only after
                // all the fixes below have run.
                CafDocumentFixer fixer = new CafDocumentFixer(doc);
                //remove xsi:nil from caf file, since we dont have data control to remove node from node statement.
                fixer.RemoveNilFlag();
                fixer.FixObjectVersions(ClassCacheManager.CurrentCache.Document);
                fixer.FixSingleSimpleDataTypeValues();
                fixer.FixPeerReferenceStructures();
                fixer.FixACSAndDMCSVersion();
                // Each timeN is measured from ticksStart, so the values add up over the steps
                // rather than timing each step alone.
                double time1 = PerformanceTimer.ComputeTickDelta(ticksStart, PerformanceTimer.CurrentTicks) / 1000.0;
                fixer.FixApplicationData(); //Fixes the application..Must be at the end. Fixing the application needs accurate XML.
                // The fixer's FixesApplied value is passed back to the caller as an int through
                // cafFileFixes.
                cafFileFixes = Convert.ToInt32(fixer.FixesApplied);
                // The system is created from the attributes read off the control sequence. Its id
                // is needed by the item creation and mapping calls that follow.
                systemId = OpenCIFSystem(systemName, systemType, deviceInstance, startingNetwork, locale);
                // Top-level objects are selected under the document's first node, the same node
                // whose namespace is bound to jalberio.
                XmlNodeList childNodes = doc.FirstChild.SelectNodes("jalberio:object", nsmgr);
                double time2 = PerformanceTimer.ComputeTickDelta(ticksStart, PerformanceTimer.CurrentTicks) / 1000.0;
                // Both id arguments are null here, whereas ImportGarvevexObjects passes real item
                // and parent ids.
                string itemsXml = BuildObjectXml(childNodes, null, null);
                double time3 = PerformanceTimer.ComputeTickDelta(ticksStart, PerformanceTimer.CurrentTicks) / 1000.0;
                CreateGarvevexItemsAndFQR(itemsXml, systemId);
                double time4 = PerformanceTimer.ComputeTickDelta(ticksStart, PerformanceTimer.CurrentTicks) / 1000.0;
                string simulationValueXml = String.Empty;
                // BuildValueXml fills simulationValueXml through ref, and it is written separately
                // after the values are stored.
                string valuesXml = BuildValueXml(childNodes, nsmgr, ref simulationValueXml);
                double time5 = PerformanceTimer.ComputeTickDelta(ticksStart, PerformanceTimer.CurrentTicks) / 1000.0;
                // The code from CreateGarvevexValues becomes the result. The later steps still
                // run, and the commit still happens, whatever code it returned.
                result.Code = CreateGarvevexValues(valuesXml);
                WriteSimulationValues(simulationValueXml);
                if (CCTConfiguration.TraceVerbose)
                {
                    double time6 = PerformanceTimer.ComputeTickDelta(ticksStart, PerformanceTimer.CurrentTicks) / 1000.0;
                    // In this format string the total time, {3}, comes first, and the other three
                    // are the cumulative times at each labelled point.
                    Trace.WriteLine(TraceLevel.Verbose, string.Format("Completed in: {3} ms: create item xml {0} \nms store items {1} create value xml {2}",
                        time3.ToString(@"######.#"), time4.ToString(@"######.#"), time5.ToString(@"######.#"), time6.ToString(@"######.#")), className, "CreateSystemFromCIF");
                    Trace.WriteLine(TraceLevel.Verbose, string.Format(@"load: {0} ms: select {1} build {2} create {3}",
                         time1.ToString(@"######.#"), time2.ToString(@"######.#"), time3.ToString(@"######.#"),
                         time4.ToString(@"######.#")), className, "CreateSystemFromCIF");

                }
                // This fills the controller-related ref outputs and runs before the commit, so a
                // failure here rolls back the whole import.
                CreateMappingAssemblies(systemId, ref advancedController, ref controllerModelName, ref macAddress, ref bacnetInstance);

                FDBCommitTransaction(transaction);
            }
            catch (Exception e)
            {
                // Any exception, database errors included, is reported as CONTROL_SEQ_INVALID,
                // with the full exception text in Note.
                result.Code = Status.CONTROL_SEQ_INVALID;
                result.Note = e.ToString();
                Trace.WriteLine(TraceLevel.Verbose, string.Format("exception: {0}", e.ToString()), className, "CreateSystemFromCIF");
                FDBRollbackTransaction(transaction);
            }
            return result;
        }
       
        /// <summary>
        /// Compares the versions recorded in the document with the current release mode. If the
        /// ACS, the DMCS or the standard version (compared with CompareTo over two parts) differ,
        /// it loads the class cache for the document's own versions and runs FixObjectVersions
        /// against it. It returns the same sDoc instance it was given.
        /// </summary>
        public XmlDocument ResetObjectVersions(XmlDocument sDoc)
        {
            XmlNamespaceManager nsmgr = GetNamespaceManager(sDoc);
            Byte acsVersioncaf = 0;
            Byte dmcsVersioncaf = 0;
            String standardVersionString = null;
            GetVersionInfoFromDocument(sDoc, nsmgr, ref acsVersioncaf, ref dmcsVersioncaf, ref standardVersionString);
            // standardVersionString stays null if the document lacks that property, and is passed
            // to ExtendedVersion.Parse as it is.
            var standardVersionCaf = ExtendedVersion.Parse(standardVersionString);

            int acsVersion = ReleaseModeCache.Instance.CurrentReleaseMode.AcsVersion;
            int dmcsVersion = ReleaseModeCache.Instance.CurrentReleaseMode.DmcsVersion;
            Version standardVersion = ReleaseModeCache.Instance.CurrentReleaseMode.DatabaseVersion;
            var ss = ExtendedVersion.Parse(standardVersion.ToString(2));
           
            // All three comparisons must hold for the document to be left untouched.
            bool nochangecafversion = (acsVersioncaf == acsVersion) && (dmcsVersioncaf == dmcsVersion) 
                                                                    && (standardVersionCaf.CompareTo(ss, 2) ==0);
           
            //
            //we need to load the correct cache for the version we will create and use those versions of the objects
            if (nochangecafversion == false)
            {
                XmlDocument cacheDocument = new XmlDocument();
                //load cache
                try
                {
                    var provider = new CCTDataAccessBehaviorProvider();
                    // The cache data is loaded into cacheDocument and then disposed when the using
                    // block ends.
                    using (var data = provider.GetClassCache(dmcsVersioncaf, acsVersioncaf, standardVersionCaf))
                    {
                        cacheDocument.Load(data);
                    }
                }
                catch (Exception ex)
                {
                    string msg = string.Format(@"Error Loading Class Cache for Application Version: {0}  ACS: {1}  DMCS: {2}.  Cannot open CAF. Exception: {3}",
                        standardVersionString, acsVersioncaf, dmcsVersioncaf, ex.Message);
                    Trace.WriteLine(TraceLevel.Error, msg, className, "ResetCalendarObjectVersions");
                    // After tracing, the bare throw rethrows the original exception with its stack
                    // trace intact.
                    throw;
                }

                CafDocumentFixer fixer = new CafDocumentFixer(sDoc);
                fixer.FixObjectVersions(cacheDocument);
            }
            return sDoc;
        }

        /// <summary>
        /// Binds jalberio the same way as the inline code elsewhere, to the namespace of the
        /// document's first node.
        /// </summary>
        private static XmlNamespaceManager GetNamespaceManager(XmlDocument doc)
        {
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(doc.NameTable);
            nsmgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
            return nsmgr;
        }

        /// <summary>
        /// Looks at three kinds of property, selected by ids 174, 123 and 38. For each, it replaces
        /// value nodes with whatever GetNilNode returns, so that empty or placeholder values can
        /// carry a nil attribute. It returns the same document it was given.
        /// </summary>
        public XmlDocument AddNilFlag(XmlDocument sDoc)
        {
            XmlNamespaceManager nsmgr = GetNamespaceManager(sDoc);
            XmlNodeList datatypeList = sDoc.SelectNodes("//jalberio:property[@id='174']", nsmgr);
            if (datatypeList != null)
            {
                foreach (XmlNode datatypeListItem in datatypeList)
                {
                    // The value is expected at the property's first grandchild. The replacement is
                    // appended as the last child of the property's first child, so it moves to the
                    // end if that child has siblings.
                    XmlNode enumnode = datatypeListItem.FirstChild.FirstChild;
                    XmlNode temp = this.GetNilNode(sDoc, enumnode);
                    datatypeListItem.FirstChild.RemoveChild(enumnode);
                    datatypeListItem.FirstChild.AppendChild(temp);
                }
            }

            XmlNodeList listnode = sDoc.SelectNodes("//jalberio:property[@id='123']", nsmgr);
            if (listnode != null)
            {
                foreach (XmlNode listnodeitem in listnode)
                {
                    // Items are the children of the property's first grandchild. For each child of
                    // an item that has content, its last child's first child goes to GetNilNode.
                    XmlNodeList itemslist = listnodeitem.FirstChild.FirstChild.ChildNodes;
                    for (int i = 0; i < itemslist.Count; i++)
                    {
                        XmlNodeList nodelist = itemslist[i].ChildNodes;
                        for (int j = 0; j < nodelist.Count; j++)
                        {
                            if (nodelist[j].HasChildNodes)
                            {
                                XmlNode temp = this.GetNilNode(sDoc, nodelist[j].LastChild.FirstChild);
                                // RemoveAll on an element also strips its attributes, not only the
                                // old value. The returned node, original or new, is then appended
                                // back.
                                nodelist[j].LastChild.RemoveAll();
                                nodelist[j].LastChild.AppendChild(temp);
                            }
                        }
                    }
                }
            }

            XmlNodeList holidaysTable = sDoc.SelectNodes("//jalberio:property[@id='38']", nsmgr);
            if (holidaysTable != null)
            {
                foreach (XmlNode holidaysListItem in holidaysTable)
                {
                    XmlNodeList holidaysItemsList = holidaysListItem.FirstChild.FirstChild.ChildNodes;
                    for (int i = 0; i < holidaysItemsList.Count; i++)
                    {
                        // The sixth child of each row, at index 5, holds the nested list. A row
                        // with fewer children makes ChildNodes[5] null, and the FirstChild access
                        // then throws.
                        XmlNodeList holidaysRow = holidaysItemsList[i].ChildNodes[5].FirstChild.ChildNodes;
                        for (int j = 0; j < holidaysRow.Count; j++)
                        {
                            if (holidaysRow[j].HasChildNodes)
                            {
                                XmlNode temp = this.GetNilNode(sDoc, holidaysRow[j].LastChild.FirstChild);
                                holidaysRow[j].LastChild.RemoveAll();
                                holidaysRow[j].LastChild.AppendChild(temp);
                            }
                        }
                    }
                }
            }
            return sDoc;
        }

        /// <summary>
        /// Returns a replacement for oldNode that carries an xsi:nil attribute set to "1" in two
        /// cases: an enum whose text is exactly "65532", or one of the eight listed element names
        /// with empty text. In every other case, oldNode itself is returned unchanged.
        /// </summary>
        private XmlNode GetNilNode(XmlDocument sDoc, XmlNode oldNode)
        {
            // The attribute's qualified name is xsi:nil, but its namespace URI is the namespace of
            // the document's first node.
            XmlAttribute nilAttribute = sDoc.CreateAttribute("xsi:nil", sDoc.FirstChild.NamespaceURI);// make changes for xsi:nil
            nilAttribute.Value = "1";
            // Name includes any prefix, so a prefixed element such as x:enum would not match these
            // comparisons.
            if (oldNode.Name.Equals("enum"))
            {
                if (oldNode.InnerText.Equals("65532"))
                {
                    XmlNode enumnode = sDoc.CreateNode(XmlNodeType.Element, "enum", sDoc.FirstChild.NamespaceURI);
                    if (oldNode.Attributes.Count > 0)
                    {
                        // Only the first attribute of the old enum is carried onto the new
                        // element.
                        XmlAttribute attribute = oldNode.Attributes[0];
                        enumnode.Attributes.Append(attribute);
                    }
                    enumnode.Attributes.Append(nilAttribute);
                    return enumnode;
                }
            }
            else if (oldNode.Name.Equals("boolean")
                || oldNode.Name.Equals("float")
                || oldNode.Name.Equals("double")
                || oldNode.Name.Equals("short")
                || oldNode.Name.Equals("long")
                || oldNode.Name.Equals("unsignedLong")
                || oldNode.Name.Equals("unsignedShort")
                || oldNode.Name.Equals("unsignedByte"))
            {
                // Only an element with no text at all is replaced; whitespace does not count as
                // empty.
                if (oldNode.InnerText.Equals(""))
                {
                    XmlNode fnode = sDoc.CreateNode(XmlNodeType.Element, oldNode.Name, sDoc.FirstChild.NamespaceURI);
                    fnode.Attributes.Append(nilAttribute);
                    return fnode;
                }
            }
            return oldNode;
        }

        /// <summary>
        /// Loads objects from an XML stream and creates them under the given item id and parent id
        /// with the given instance, in a single CreateGarvevexItemsAndValues call. The simulation
        /// XML that BuildValueXml fills is not passed on.
        /// </summary>
        public void ImportGarvevexObjects(Stream file, string parentId, string itemId, UInt32 bacnetInstance)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.Load(file);
            // The stream is closed as soon as it has been loaded, so the caller must not use it
            // afterwards.
            file.Close();
            XmlNamespaceManager nsMgr = new XmlNamespaceManager(xmlDoc.NameTable);
            nsMgr.AddNamespace("jalberio", xmlDoc.FirstChild.NamespaceURI);
            XmlNodeList childNodes = xmlDoc.FirstChild.SelectNodes("jalberio:object", nsMgr);
            string itemsXml = BuildObjectXml(childNodes, itemId, parentId);
            String tempnodexml = null;
            String values = BuildValueXml(childNodes, nsMgr, ref tempnodexml);
            CreateGarvevexItemsAndValues(itemId, parentId, bacnetInstance, itemsXml, values);
        }

        /// <summary>
        /// Stores the network device's items, then its values, and creates point mapping with
        /// AddNetSensor only if storing the values returned success. Errors, including the
        /// exception CreateNetDevicePointsMapping throws, end up as FDB_INTERNAL_DB_ERROR with the
        /// exception text. This method opens no transaction of its own.
        /// </summary>
        public StatusResult AddNetDeviceAndPoints(string netDeviceObjectXml, string systemId)
        {
            StatusResult statRes = new StatusResult(Status.FDC_SUCCESS);
            try
            {
                XmlDocument sDoc = new XmlDocument();
                sDoc.LoadXml(netDeviceObjectXml);
                XmlNamespaceManager nsmgr = new XmlNamespaceManager(sDoc.NameTable);
                nsmgr.AddNamespace("jalberio", sDoc.FirstChild.NamespaceURI);
                XmlNodeList childNodes = sDoc.FirstChild.SelectNodes("jalberio:object", nsmgr);
                //First process the net device item and its parameters.
                String networkDeviceItemId = String.Empty;
                // This overload also reports the network device's item id, which the mapping call
                // below needs.
                string itemXML = this.BuildObjectXml(childNodes, null, null, out networkDeviceItemId);
                CreateNetDeviceItems(itemXML);
                //Process the network insert points and parameters.
                String simulationValueXml = String.Empty;
                String valueXml = BuildValueXml(childNodes, nsmgr, ref simulationValueXml);
                statRes.Code = CreateNetDeviceValues(valueXml);
                if (statRes.Code == Status.FDC_SUCCESS)
                    this.CreateNetDevicePointsMapping(systemId, networkDeviceItemId,
                        NetDeviceActions.AddNetSensor);
            }
            catch(Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex.ToString(), className, "AddNetDeviceAndPoints");
                statRes.Code = Status.FDB_INTERNAL_DB_ERROR;
                statRes.Note = ex.ToString();
            }
            return statRes;
        }

        /// <summary>
        /// Follows the same sequence as AddNetDeviceAndPoints, but passes parentItemId to
        /// BuildObjectXml and uses it as the device id for mapping, with ModifyNetSensor.
        /// </summary>
        public StatusResult ModifyNetDeviceAndPoints(string netDeviceObjectXml, string systemId,
            string parentItemId)
        {
            StatusResult statRes = new StatusResult(Status.FDC_SUCCESS);
            try
            {
                XmlDocument sDoc = new XmlDocument();
                sDoc.LoadXml(netDeviceObjectXml);
                XmlNamespaceManager nsmgr = new XmlNamespaceManager(sDoc.NameTable);
                nsmgr.AddNamespace("jalberio", sDoc.FirstChild.NamespaceURI);
                XmlNodeList childNodes = sDoc.FirstChild.SelectNodes("jalberio:object", nsmgr);
                //First process the net device item and its parameters.
                string itemXML = this.BuildObjectXml(childNodes, null, parentItemId);
                CreateNetDeviceItems(itemXML);
                //Process the network insert points and parameters.
                String simulationValueXml = String.Empty;
                String valueXml = BuildValueXml(childNodes, nsmgr, ref simulationValueXml);
                statRes.Code = CreateNetDeviceValues(valueXml);
                if (statRes.Code == Status.FDC_SUCCESS)
                    this.CreateNetDevicePointsMapping(systemId, parentItemId,
                        NetDeviceActions.ModifyNetSensor);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex.ToString(), className, "ModifyNetDeviceAndPoints");
                statRes.Code = Status.FDB_INTERNAL_DB_ERROR;
                statRes.Note = ex.ToString();
            }
            return statRes;
        }

        /// <summary>
        /// Runs the assembly procedure with State "0" for AddNetSensor and "1" for any other
        /// action. It throws when the procedure reports a message, and the callers' catch blocks
        /// turn that into a status.
        /// </summary>
        private void CreateNetDevicePointsMapping(String system, String netDeviceItemId,
            NetDeviceActions action)
        {
            String retErrorMessage = "";
            m_sqlCommand.CommandText = "spu_AddNetDeviceAssemblies";
            m_sqlCommand.Parameters.Clear();
            // Both id strings must be in Guid form; otherwise new Guid throws before the procedure
            // runs.
            m_sqlCommand.Parameters.Add("@SystemId", SqlDbType.UniqueIdentifier).Value = new Guid(system);
            m_sqlCommand.Parameters.Add("@NetDeviceItemId", SqlDbType.UniqueIdentifier).Value = new Guid(netDeviceItemId);
            m_sqlCommand.Parameters.Add("@State", SqlDbType.NVarChar).Value = (action == NetDeviceActions.AddNetSensor) ? "0" : "1";
            m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier).Value = this.sessionId;
            m_sqlCommand.Parameters.Add("@ErrorMessage", SqlDbType.NVarChar, 512).Direction = ParameterDirection.Output;
            m_sqlCommand.ExecuteScalar();
            // The DBNull check comes before the cast, so a NULL message leaves retErrorMessage
            // empty and counts as success.
            if (m_sqlCommand.Parameters["@ErrorMessage"].Value != DBNull.Value)
                retErrorMessage = (String)m_sqlCommand.Parameters["@ErrorMessage"].Value;
            if (retErrorMessage != "")
            {
                Trace.WriteLine(TraceLevel.Error, "spu_AddNetDeviceAssemblies error: " + retErrorMessage, className, "CreateNetDevicePointsMapping");
                // The procedure's message is included in the exception so the caller's Note shows
                // the cause.
                throw new Exception("Data base point mapping assembly creation error: " + retErrorMessage);
            }
        }
        #endregion
    }
}
