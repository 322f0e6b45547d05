namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using System.Diagnostics;
    using System.IO;
    using System.Xml;
    using System.Text;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using SolreTra.Garvevex.DataAccess.LocalRequests;

    using GarvevexIII.Constants;
    using EquipDateTime = SolreTra.Garvevex.DataAccess.DataTypes.EquipDateTime;
    
    /// <summary>
    /// The calls to methods on this class actually call the sp's on the SQL sever - processing the requests locally
    /// on the machine version of CCT we are running - meant to be used as a static instance that has no state.
    /// </summary>

    public partial class FdbStoredProcWrapper : IFdbStoredProcedures, IDisposable
    {
        /// <summary>
        /// Gets the item id of the item from the FDB based on the classId and Instance
        /// </summary>
        /// <param name="bacnetClassid">The bacnet classId of the item</param>
        /// <param name="instance">the instance of the item</param>
        /// <returns>the item id from the FDB</returns>
        public Guid GetItemidFromBacoid(String bacnetClassid, int instance)
        {
            m_sqlCommand.CommandText = "spu_GetItemFromBacOid";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@classid", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = bacnetClassid;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@instance", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = instance;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemid", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = System.Data.ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // If the procedure leaves @itemid unset, Value is DBNull and this cast throws
            // InvalidCastException.
            return (Guid)m_sqlParameter.Value;
        }

        /// <summary>
        /// Get GarvevexClassId Based on itemReference
        /// </summary>
        /// <param name="itemReference"> Item Reference as string </param>
        /// <returns> class Id returns from FDB sp </returns>
        public int? GetGarvevexClassId(string itemReference)
        {
            m_sqlCommand.CommandText = "spu_GetGarvevexClassId";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemReference", SqlDbType.NVarChar, 400);
            m_sqlParameter.Value = itemReference;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@classId", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // SqlValue is read as SqlInt32 so a database NULL can be tested with IsNull instead of
            // failing a cast from DBNull.
            SqlInt32 classId = (SqlInt32)m_sqlCommand.Parameters["@classId"].SqlValue;

            if (classId.IsNull)
            {
                // Null means the procedure returned no class for this reference.
                return null;
            }
            
            return classId.Value;
        }

        /// <summary>
        /// GetAdvancedReferences from selected item
        /// </summary>
        /// <param name="itemReference"> The Item Ref of the item that is selected </param>
        /// <returns> A concatenated string to datatype statusResult </returns>
        public StatusResult GetAdvancedReferences(string itemReference)
        {
            m_sqlCommand.CommandText = "spu_GetAdvancedReferences";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ItemId", System.Data.SqlDbType.NVarChar, 400);
            m_sqlParameter.Value = itemReference;

            StatusResult result = new StatusResult();

            try
            {
                myReader = m_sqlCommand.ExecuteReader();

                if (myReader.HasRows)
                {
                    result.Note = string.Empty;

                    while (myReader.Read())
                    {
                        // Rows are joined with "\n" and no leading separator, so "A","B" gives
                        // "A\nB". An empty first value leaves Note empty, and the next value is
                        // then added without a newline.
                        result.Note = result.Note + (string.IsNullOrEmpty(result.Note) ? string.Empty : "\n") + myReader[0];
                    }
                }
            }
            catch(Exception e)
            {
                // Failures are reported through the result instead of thrown; Note carries the
                // full exception text.
                result.Code = Status.GeneralError;
                result.Note = e.ToString();
            }
            finally
            {
                // The reader is held in a shared field. Closing it frees the connection, which
                // cannot run another command while a reader is open.
                if (myReader != null)
                {
                    myReader.Close();
                }
            }
            
            return result;
        }

        /// <summary>
        /// Used to request from the database the current list of installed packages.
        /// This information should match in-memory copies of the loaded packages on the EDM/DxAgent.
        /// However, sometimes if DxAgent crash, the in-memory copy of the packages may not
        /// be accurate.  In this case you can trust the information returned from the database.
        /// </summary>
        /// <returns></returns>
        public DataSet GetInstalledPackages()
        {
            DataSet result = new DataSet("InstalledPackages");
            m_sqlCommand.CommandText = "spu_GetPackages";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            DataTable table = new DataTable("Package");

            using (SqlDataReader reader = m_sqlCommand.ExecuteReader())
            {
                this.myReader = reader;

                table.Columns.Add("PackageName");
                table.Columns.Add("Description");
                table.Columns.Add("BuildNumber");
                table.Columns.Add("BuildDateTime");
                table.Columns.Add("PackageType");

                while (myReader.Read())
                {
                    // This is an ordinal, case-sensitive match, so only rows whose state is
                    // exactly "Installed" are kept. Every column is an untyped string, and DBNull
                    // values become empty strings.
                    if (myReader["InstallState"].ToString().Equals("Installed", StringComparison.Ordinal))
                    {
                        table.Rows.Add(myReader["PackageName"].ToString(), myReader["Description"].ToString(), myReader["BuildNumber"].ToString(), myReader["BuildDateTime"].ToString(), myReader["PackageType"].ToString());
                    }
                }
            }

            result.Tables.Add(table);

            return result;
        }

        /// <summary>
        /// Gets the discovered devices from the FDB
        /// </summary>
        /// <param name="deviceResultFilter">device filter</param>
        /// <returns>the discovery list as a command</returns>
        internal Command GetDiscoveredList(int deviceResultFilter)
        {
            CommandParameter[] requestParams = new CommandParameter[4];

            for (int i = 0; i < requestParams.Length; i++)
            {
                requestParams[i] = new CommandParameter();
            }

            requestParams[0].Value = new CustomSerializableGarvevexEnum((ushort)2);
            requestParams[1].Value = new GarvevexTime((byte)DateTime.Now.Hour, (byte)DateTime.Now.Minute, (byte)DateTime.Now.Second, (byte)DateTime.Now.Millisecond);
            // The year is stored as an offset from 1900, so 2024 becomes 124. DayOfWeek gives
            // Sunday as 0.
            requestParams[2].Value = new GarvevexDate((byte)(DateTime.Now.Year - 1900), (byte)DateTime.Now.Month, (byte)DateTime.Now.Day, (byte)DateTime.Now.DayOfWeek);

            m_sqlCommand.CommandText = "spu_GetDiscoveryList";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            // The filter must fit in 0 to 255 to be sent as TinyInt.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@DeviceResultFilter", System.Data.SqlDbType.TinyInt);
            m_sqlParameter.Value = deviceResultFilter;

            SqlDataReader reader = m_sqlCommand.ExecuteReader();

            GarvevexList discoveryList = new GarvevexList();

            // Columns are read by position 0 to 6, so the procedure's column order must match.
            // GetString throws on a NULL column.
            try
            {
            while (reader.Read())
            {
                GarvevexList discoveryEntry = new GarvevexList();

                discoveryEntry.Add(reader.GetString(0).Trim());
                discoveryEntry.Add(reader.GetString(1).Trim());
                // The int-to-uint casts wrap negatives, so -1 becomes 4294967295. The ushort cast
                // keeps only the low 16 bits.
                discoveryEntry.Add((uint)reader.GetInt32(2));
                discoveryEntry.Add(new CustomSerializableGarvevexEnum((ushort)reader.GetInt32(3)));
                discoveryEntry.Add(new CustomSerializableGarvevexEnum((ushort)6));
                discoveryEntry.Add((uint)reader.GetInt32(4));
                discoveryEntry.Add(new GarvevexListOf());
                discoveryEntry.Add(new GarvevexBinary());
                discoveryEntry.Add(reader.GetString(5).Trim());
                discoveryEntry.Add(new GarvevexBACoid((uint)reader.GetInt32(6)));
                // Each entry always holds these ten elements in this order.
                discoveryList.Add(discoveryEntry);
            }

            }
            finally
            {
                reader.Close();
            }

            // The discovery list fills the last slot only after the reader has been fully
            // consumed.
            requestParams[3].Value = discoveryList;

            Command request = new Command();
            request.ID = (ushort)673;
            request.Parameters = requestParams;

            return request;
        }

        /// <summary>
        /// Removes the system from the database
        /// </summary>
        /// <param name="system">The system to remove</param>
        /// <returns>The status of the operation</returns>
        public Status RemoveSystem(string system)
        {
            this.m_sqlCommand.CommandText = "spu_RemoveSystem";
            this.m_sqlCommand.Parameters.Clear();

            this.m_sqlParameter = this.m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            this.m_sqlParameter.Value = this.sessionId;

            this.m_sqlParameter = this.m_sqlCommand.Parameters.Add("@Reference", System.Data.SqlDbType.UniqueIdentifier);
            // system must be a GUID string; otherwise new Guid throws FormatException before the
            // procedure runs.
            this.m_sqlParameter.Value = new Guid(system);

            this.m_sqlParameter = this.m_sqlCommand.Parameters.Add("@ErrorMessage", SqlDbType.NVarChar, 128);
            this.m_sqlParameter.Direction = ParameterDirection.Output;

            this.m_sqlCommand.ExecuteScalar();

            // A message from the procedure is a failure; exceptions reach the caller.
            if (this.m_sqlCommand.Parameters["@ErrorMessage"].Value is string errorMessage && errorMessage != "")
            {
                Trace.WriteLine(TraceLevel.Error, "spu_RemoveSystem error: " + errorMessage, className, "RemoveSystem");
                return Status.GeneralError;
            }
            return Status.NoError;
        }

        /// <summary>
        /// ACS and DMCS are reset to 0 when absent, but standardVersion keeps its incoming value
        /// when no 3671 property is found. byte.Parse throws for a non-number or a value above 255,
        /// and every selected property must carry an id attribute.
        /// </summary>
        private static void GetVersionInfoFromDocument(XmlDocument doc, XmlNamespaceManager nsmgr, ref byte acsVersion, ref byte dmcsVersion, ref string standardVersion)
        {
            acsVersion = 0;
            dmcsVersion = 0;

            // According to the PM, the ACS version (id = 4128), the DMCS version (id=4129), and the Caf Upgrade Version (id = 3671) are contained in the "Application Data Object" object.  
            XmlNodeList targets = doc.SelectNodes("jalberio:objects/jalberio:object[1]/jalberio:property | jalberio:objects/jalberio:object[@classid='575']/jalberio:property[@id='3671']", nsmgr);
            foreach (XmlNode node in targets)
            {
                // The selection is a union: every property of the first object plus property 3671
                // of the 575 object. Ids not listed below are ignored.
                switch (int.Parse(node.Attributes["id"].Value))
                {
                    case 4128:
                        acsVersion = byte.Parse(node.FirstChild.FirstChild.InnerText);
                        break;

                    case 4129:
                        dmcsVersion = byte.Parse(node.FirstChild.FirstChild.InnerText);
                        break;

                    case 3671:
                        standardVersion = node.InnerText;
                        break;
                }
            }
        }

        /// <summary>
        /// Creates the system on the database from Cif File and sends to SP
        /// </summary>
        /// <param name="file">the Cif file</param>
        /// <param name="systemId">The system Id of the create</param>
        /// <param name="systemName">The name of the system</param>
        /// <param name="systemType">The type of the system</param>
        /// <param name="systemMapped">Is the system mapped on the server</param>
        /// <param name="controlSeqStandardVersionString">The control sequence version of the server</param>
        /// <param name="locale">The system locale</param>
        /// <param name="advancedController">Controller type</param>
        /// <param name="controllerModelName">Controller type name</param>
        /// <param name="macAddress">Mac address of device</param>
        /// <param name="bacnetInstance">Bacnet instance of device</param>
        /// <param name="cafFileFixes">The database FIX information</param>
        /// <param name="acsVersion">ACS Version</param>
        /// <param name="dmcsVersion">DMCS Version</param>
        /// <param name="jobInfo">the ps xml</param>
        /// <returns>Returns the status of the action</returns>
        public StatusResult CreateSystemFromCIF(
            string file,
            ref string systemId,
            ref string systemName,
            ref int systemType,
            ref bool systemMapped,
            ref string controlSeqStandardVersionString,
            ref int locale,
            ref bool advancedController,
            ref string controllerModelName,
            ref int macAddress,
            ref int bacnetInstance,
            ref int cafFileFixes,
            ref byte acsVersion,
            ref byte dmcsVersion,
            ref UnprocessedXml jobInfo)
        {
            StatusResult result = new StatusResult(Status.NoError);

            long timestamp = SolreTra.Garvevex.PerformanceTimer.CurrentTicks;

            // default json job info to empty for now
            jobInfo.Data = string.Empty;

            // first create a transaciton
            System.Data.SqlClient.SqlTransaction transaction = this.FDBBeginTransaction();
            // Every procedure call below runs inside this transaction until it is committed or
            // rolled back.
            this.FDBSetTransaction(transaction);

            try
            {
                // open the file
                XmlDocument doc = new XmlDocument();

                CafFileUtilities.UnzipCaf(file, doc);

                XmlNode jobInfoNode = doc.SelectSingleNode("//jobInfo");

                if (jobInfoNode != null)
                {
                    jobInfo.Data = jobInfoNode.OuterXml;
                }

                XmlNamespaceManager nsmgr = new XmlNamespaceManager(doc.NameTable);

                // The namespace is on the first child of the document
                nsmgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);

                // If the document has no 3671 property, the caller's incoming string is kept.
                // Whether the "not found" branch below runs therefore depends on what the caller
                // passed in.
                GetVersionInfoFromDocument(doc, nsmgr, ref acsVersion, ref dmcsVersion, ref controlSeqStandardVersionString);

                // A CAF whose ACS version is newer than this tool is refused, while an older one
                // is accepted. For example, with a tool ACS of 5, a CAF ACS of 4 passes and 6 is
                // refused. DMCS must be equal after normalizing both sides.
                if ((FdcStaticData.ACSVersion < acsVersion) ||
                    (Packages.ReleaseModePackageInfo.NormalizeDmcsVersion(FdcStaticData.DMCSVersion) != Packages.ReleaseModePackageInfo.NormalizeDmcsVersion(dmcsVersion)))
                {
                    result.Code = Status.CafVersionIncompatible;
                    result.Note = "The CCT version is incompatible with the caf file version";
                    // Roll back before returning so the shared command is not left enlisted in an
                    // open transaction.
                    FDBRollbackTransaction(transaction);
                    return result;
                }
                
                // get the control sequence object
                XmlNode controlSequenceObject = doc.SelectSingleNode("jalberio:objects/jalberio:object[@classid='575']", nsmgr);

                if (controlSequenceObject == null)
                {
                    result.Code = SolreTra.GarvevexIII.Constants.Status.ApplicationMissing;
                    result.Note = " Missing Control Sequence - Invalid Application";
                    
                    Trace.WriteLine(TraceLevel.Verbose, "Control Sequence object does not exist", className, "CreateSystemFromCIF");

                    FDBRollbackTransaction(transaction);
                    return result;
                }

                // the version change request takes a semantic version number and breaks it apart into 4 used below
                System.Version applicationVersion = null;

                // check if the version returned is null or empty 
                if (!string.IsNullOrEmpty(controlSeqStandardVersionString))
                {
                    // The application version is a protected value, so CCT cannot import a CAF with an application version different than the current one
                    String[] version = controlSeqStandardVersionString.Split('.');
                    applicationVersion = new System.Version(int.Parse(version[0]), int.Parse(version[1]), int.Parse(version[2]), int.Parse(version[3]));

                    if (!FdcStaticData.DatabaseVersion.Equals(applicationVersion))
                    {
                        if (applicationVersion.Major > FdcStaticData.DatabaseVersion.Major ||
                            (applicationVersion.Major == FdcStaticData.DatabaseVersion.Major && applicationVersion.Minor > FdcStaticData.DatabaseVersion.Minor))
                        {
                            result.Code = Status.ReadOnlyRequireReleaseMode;
                            result.Note = "CAF File Version " + applicationVersion.ToString() + " is greater than CCT version " + FdcStaticData.DatabaseVersion.ToString() + ".  Cannot open CAF.";

                            Trace.WriteLine(TraceLevel.Warning, "CAF File Version " + applicationVersion.ToString() + " is greater than CCT version " + FdcStaticData.DatabaseVersion.ToString() + ".  Cannot open CAF.", className, "CreateSystemFromCIF");
                            FDBRollbackTransaction(transaction);
                            return result;
                        }
                    }
                    
                    try
                    {
                        // This sets the cache that FixObjectVersions reads through
                        // ClassCacheManager.CurrentCache further down, so it must run before the
                        // fixer.
                        ClassCacheManager.LoadCache(dmcsVersion, acsVersion, new ExtendedVersion(applicationVersion));
                    }
                    catch (Exception e)
                    {
                        result.Code = Status.ReadOnlyRequireReleaseMode;
                        string msg = string.Format("Error Loading Class Cache for Application Version: {0}  ACS: {1}  DMCS: {2}.  Cannot open CAF. Exception: {3}",
                            applicationVersion.ToString(2), acsVersion, dmcsVersion, e.Message);
                        result.Note = msg;
                        Trace.WriteLine(TraceLevel.Error, msg, className, "CreateSystemFromCIF");
                        FDBRollbackTransaction(transaction);
                        return result;
                    }
                }
                else
                {
                    result.Code = Status.ReadOnlyRequireReleaseMode;

                    string msg = string.Format("CAF File Version not found.  Cannot open CAF.", new object());
                    result.Note = msg;
                    Trace.WriteLine(TraceLevel.Error, msg, className, "CreateSystemFromCIF");
                    FDBRollbackTransaction(transaction);
                    return result;
                }

                // system ID 3899
                int systemDataBaseId = 0;

                // system BacoId - 3503
                int systemBacnetInstance = 0;

                // get the object list
                XmlNodeList childNodes = controlSequenceObject.ChildNodes;

                // find the needed system information
                foreach (XmlNode node in childNodes)
                {
                    // Each child must have a numeric id attribute or this throws into the outer
                    // catch. Unlisted ids are skipped, and a repeated id keeps the last value.
                    switch (int.Parse(node.Attributes["id"].Value))
                    {
                        case 3503:
                            systemBacnetInstance = int.Parse(node.InnerText);
                            break;

                        case 3899:
                            systemDataBaseId = int.Parse(node.InnerText);
                            break;

                        case 3900:
                            systemType = int.Parse(node.InnerText);
                            break;

                        case 2390:
                            systemName = node.InnerText;
                            break;

                        case 3912:
                            systemMapped = XmlConvert.ToBoolean(node.InnerText);
                            break;
                            
                        case 63262:
                            locale = int.Parse(node.InnerText);
                            break;

                    }
                }

                // The fixer is given this document and nothing it returns is used. Its repairs
                // must therefore be in place before the object list is selected from the document
                // below.
                CafDocumentFixer fixer = new CafDocumentFixer(doc);
                
                fixer.RemoveNilFlag(); 

                fixer.FixObjectVersions(ClassCacheManager.CurrentCache.Document);
                fixer.FixSingleSimpleDataTypeValues();
                fixer.FixPeerReferenceStructures();
                fixer.FixACSAndDMCSVersion(); // This will now only fix ACS and DMCS version if cache document does not contain it.

                // The Property ID referenced in appDataObjOffset is the first application-specific property_id range that is not protected from import
                double loadTimeSec = SolreTra.Garvevex.PerformanceTimer.ComputeTickDelta(timestamp, PerformanceTimer.CurrentTicks) / 1000;
                fixer.FixApplicationData();
                cafFileFixes = Convert.ToInt32(fixer.FixesApplied);

                // create the system in the database
                systemId = this.OpenCIFSystem(systemName, systemType, systemDataBaseId, systemBacnetInstance, locale);

                // get the item list
                XmlNodeList list = doc.FirstChild.SelectNodes("jalberio:object", nsmgr);

                // Every timing is measured from the same start ticks, so the values are
                // cumulative. For example, build 2.0 and create 5.0 mean storing took about 3.0.
                double selectAndBuildStartTimeSec = SolreTra.Garvevex.PerformanceTimer.ComputeTickDelta(timestamp, PerformanceTimer.CurrentTicks) / 1000;
                string objectXml = BuildObjectXml(list, null, null);
                double buildTimeSec = PerformanceTimer.ComputeTickDelta(timestamp, PerformanceTimer.CurrentTicks) / 1000;

                this.CreateGarvevexItemsAndFQR(objectXml, systemId);
                double createItemsTimeSec = PerformanceTimer.ComputeTickDelta(timestamp, PerformanceTimer.CurrentTicks) / 1000;

                string deviceDiscoveryId = string.Empty;
                objectXml = this.BuildValueXml(list, nsmgr, ref deviceDiscoveryId);
                double buildValueXmlTimeSec = PerformanceTimer.ComputeTickDelta(timestamp, PerformanceTimer.CurrentTicks) / 1000;

                // A non-NoError code here does not stop the simulation values, the mapping
                // assemblies or the commit that follow.
                result.Code = this.CreateGarvevexValues(objectXml);
                this.WriteSimulationValues(deviceDiscoveryId);

                if (CCTConfiguration.TraceVerbose)
                {
                    double totalLoadTimeSec = PerformanceTimer.ComputeTickDelta(timestamp, PerformanceTimer.CurrentTicks)/1000;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {3} ms: create item xml {0} \nms store items {1} create value xml {2}",
                        buildTimeSec.ToString("######.#"),
                        createItemsTimeSec.ToString("######.#"),
                        buildValueXmlTimeSec.ToString("######.#"),
                        totalLoadTimeSec.ToString("######.#")),
                        className, "CreateSystemFromCIF");


                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("load: {0} ms: select {1} build {2} create {3}",
                        loadTimeSec.ToString("######.#"),
                        selectAndBuildStartTimeSec.ToString("######.#"),
                        buildTimeSec.ToString("######.#"),
                        createItemsTimeSec.ToString("######.#")),
                        className, "CreateSystemFromCIF");
                }

                this.CreateMappingAssemblies(systemId, ref advancedController, ref controllerModelName, ref macAddress, ref bacnetInstance);

                // Commit happens only after every step above has run without throwing. An
                // exception anywhere, including after OpenCIFSystem, rolls the whole import back
                // in the catch.
                this.FDBCommitTransaction(transaction);
            }
            catch (Exception e)
            {
                result.Code = Status.ApplicationMissing;
                result.Note = e.ToString();

                Trace.WriteLine(TraceLevel.Verbose, string.Format("exception: {0}", e.ToString()), className, "CreateSystemFromCIF");
                this.FDBRollbackTransaction(transaction);
            }

            return result;
        }

        /// <summary>
        /// This method resolves calendar object versions based on the application version found in the provided
        /// Caf document.  For more information see method signature in  ICafHandler.cs
        /// </summary>
        /// <param name="sDoc"></param>
        /// <returns></returns>
        public XmlDocument ResetObjectVersions(XmlDocument sDoc)
        {
            XmlNamespaceManager nsmgr = GetNamespaceManager(sDoc);
            byte acsVersion = 0;
            byte dmcsVersion = 0;
            string standardVersion = null;
            GetVersionInfoFromDocument(sDoc, nsmgr, ref acsVersion, ref dmcsVersion, ref standardVersion);

            ExtendedVersion applicationVersionTarget = ExtendedVersion.Parse(standardVersion);

            int acsVersionCurrent = SolreTra.Garvevex.DataAccess.Packages.ReleaseModeCache.Instance.CurrentReleaseMode.AcsVersion;
            int dmcsVersionCurrent = SolreTra.Garvevex.DataAccess.Packages.ReleaseModeCache.Instance.CurrentReleaseMode.DmcsVersion;
            Version applicationVersionCurrent = SolreTra.Garvevex.DataAccess.Packages.ReleaseModeCache.Instance.CurrentReleaseMode.DatabaseVersion;
            ExtendedVersion applicationVersionCurrentExtended = ExtendedVersion.Parse(applicationVersionCurrent.ToString(2));

            bool matches = (acsVersion == acsVersionCurrent && dmcsVersion == dmcsVersionCurrent &&  (applicationVersionTarget.CompareTo(applicationVersionCurrentExtended, 2) == 0));

            if (!matches)
            {
                XmlDocument classesDoc = new XmlDocument();

                try
                {
                    CCTDataAccessBehaviorProvider provider = new CCTDataAccessBehaviorProvider();
                    using (Stream stream = provider.GetClassCache(dmcsVersion, acsVersion, applicationVersionTarget))
                    {
                        classesDoc.Load(stream);
                    }
                }
                catch (Exception e)
                {
                    string msg = string.Format("Error Loading Class Cache for Application Version: {0}  ACS: {1}  DMCS: {2}.  Cannot open CAF. Exception: {3}",
                           standardVersion, acsVersion, dmcsVersion, e.Message);
                    Trace.WriteLine(TraceLevel.Error, msg, className, "ResetCalendarObjectVersions");
                    // The error is logged with the versions involved, then rethrown with its
                    // original stack.
                    throw;
                }

                CafDocumentFixer fixer = new CafDocumentFixer(sDoc);
                fixer.FixObjectVersions(classesDoc);
            }

            // The same instance that was passed in is returned, modified in place when versions
            // differed.
            return sDoc;
        }

        private static XmlNamespaceManager GetNamespaceManager(XmlDocument doc)
        {
            XmlNamespaceManager nsmgr = new System.Xml.XmlNamespaceManager(doc.NameTable);
            // The prefix is bound to the namespace of FirstChild, so the root element must be the
            // first node. An XML declaration or comment ahead of it would be picked instead.
            nsmgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);

            return nsmgr;
        }

        /// <summary>
        /// This method adds nil flags to any properties of enumGarvevexType and 
        /// enumGarvevexWritable containing the value 65532.
        /// If the manual construction does not add the flags, the import that calls
        /// this method will fail and cause the CIF file to be rejected.
        /// </summary>
        /// <param name="sDoc"></param>
        /// <returns></returns>
        public System.Xml.XmlDocument AddNilFlag(System.Xml.XmlDocument sDoc)
        {
            XmlNamespaceManager nsmgr = GetNamespaceManager(sDoc);

            // this section is for property ID 174 that does not have the nil flag in the caf file.
            XmlNodeList propertiesToFix = sDoc.SelectNodes("//jalberio:property[@id='174']", nsmgr);

            if (propertiesToFix != null)
            {
                foreach (XmlNode property in propertiesToFix)
                {
                    XmlNode oldNode = property.FirstChild.FirstChild;

                    XmlNode newNode = GetNilNode(sDoc, oldNode);

                    // Remove the old node and insert the new one.
                    property.FirstChild.RemoveChild(oldNode);
                    property.FirstChild.AppendChild(newNode);
                }
            }

            // This section is for calendar special events that need the nil flags for missing days.
            propertiesToFix = sDoc.SelectNodes("//jalberio:property[@id='123']", nsmgr);

            if (propertiesToFix != null)
            {
                foreach (XmlNode property in propertiesToFix)
                {
                    XmlNodeList list = property.FirstChild.FirstChild.ChildNodes;

                    for (int i = 0; i < list.Count; i++)
                    {
                        XmlNodeList childList = list[i].ChildNodes;

                        for (int s = 0; s < childList.Count; s++)
                        {
                            if (childList[s].HasChildNodes)
                            {
                                XmlNode oldNode = childList[s].LastChild.FirstChild;

                                XmlNode newNode = GetNilNode(sDoc, oldNode);

                                // RemoveAll also strips the attributes and any other children of
                                // this element, leaving only the returned node.
                                childList[s].LastChild.RemoveAll();
                                childList[s].LastChild.AppendChild(newNode);
                            }
                        }
                    }
                }
            }

            // This section is for DSTWindows special events that need the nil flags for missing enumeration fields.
            propertiesToFix = sDoc.SelectNodes("//jalberio:property[@id='38']", nsmgr);

            if (propertiesToFix != null)
            {
                foreach (XmlNode property in propertiesToFix)
                {
                    XmlNodeList list = property.FirstChild.FirstChild.ChildNodes;

                    for (int i = 0; i < list.Count; i++)
                    {
                        // The sixth child of each window entry is read by fixed position. An entry
                        // with fewer children yields null here and throws.
                        XmlNodeList childList = list[i].ChildNodes[5].FirstChild.ChildNodes;

                        for (int s = 0; s < childList.Count; s++)
                        {
                            if (childList[s].HasChildNodes)
                            {
                                XmlNode oldNode = childList[s].LastChild.FirstChild;

                                XmlNode newNode = GetNilNode(sDoc, oldNode);

                                childList[s].LastChild.RemoveAll();
                                childList[s].LastChild.AppendChild(newNode);
                            }
                        }
                    }
                }
            }

            return sDoc;
        }

        private XmlNode GetNilNode(XmlDocument sDoc, XmlNode oldNode)
        {
            // Prepare the new node to add the attribute.
            XmlAttribute attribute = sDoc.CreateAttribute("xsi:nil", sDoc.FirstChild.NamespaceURI);
            attribute.Value = "1";

            // Import writable enum that is nil and add nil flag for this imported writable enum.
            if (oldNode.Name.Equals("enum"))
            {
                // Only the literal text 65532 is turned into a nil enum; any other enum is
                // returned unchanged.
                if (oldNode.InnerText.Equals("65532"))
                {
                    XmlNode newNode = sDoc.CreateNode(XmlNodeType.Element, "enum", sDoc.FirstChild.NamespaceURI);

                    if (oldNode.Attributes.Count > 0)
                    {
                        // Only the first attribute of the old enum is carried onto the new
                        // element.
                        XmlAttribute enumAttribute = oldNode.Attributes[0];
                        newNode.Attributes.Append(enumAttribute);
                    }

                    newNode.Attributes.Append(attribute);

                    return newNode;
                }
            }
            else if (oldNode.Name.Equals("boolean") || oldNode.Name.Equals("float") || oldNode.Name.Equals("double") || oldNode.Name.Equals("short") || oldNode.Name.Equals("long") || 
                     oldNode.Name.Equals("unsignedLong")  || oldNode.Name.Equals("unsignedShort") || oldNode.Name.Equals("unsignedByte"))
            {
                // Empty numeric or boolean values become a childless element carrying the nil
                // flag. Names are matched case-sensitively, and any other element name is returned
                // unchanged.
                if (oldNode.InnerText.Equals(""))
                {
                    XmlNode newNode = sDoc.CreateNode(XmlNodeType.Element, oldNode.Name, sDoc.FirstChild.NamespaceURI);
                    newNode.Attributes.Append(attribute);

                    return newNode;
                }
            }

            return oldNode;
        }

        /// <summary>
        /// Imports the objects into the system
        /// </summary>
        /// <param name="file">the import file</param>
        /// <param name="parentId">the parent id to import under</param>
        /// <param name="itemId">the item id that is being imported</param>
        /// <param name="bacnetInstance">the bacnet id that is being exported</param>
        public void ImportGarvevexObjects(Stream file, string parentId, string itemId, uint bacnetInstance)
        {
            XmlDocument doc = new XmlDocument();
            
            doc.Load(file);
            // This method closes the caller's stream once the document is loaded.
            file.Close();

            XmlNamespaceManager nsmgr = new XmlNamespaceManager(doc.NameTable);

            // The namespace is on the first child of the document
            nsmgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);

            XmlNodeList list = doc.FirstChild.SelectNodes("jalberio:object", nsmgr);
            string objectXml = this.BuildObjectXml(list, itemId, parentId);

            string deviceDiscoveryId = null;
            string objectValues = this.BuildValueXml(list, nsmgr, ref deviceDiscoveryId);

            this.CreateGarvevexItemsAndValues(itemId, parentId, bacnetInstance, objectXml, objectValues);
        }

        /// <summary>
        /// Adds the net device to the database
        /// </summary>
        /// <param name="netDeviceObjectXml">the xml of the PSXML objects</param>
        /// <param name="systemId">the system id of hte net device</param>
        /// <returns>the result of the add</returns>
        public StatusResult AddNetDeviceAndPoints(string netDeviceObjectXml, string systemId)
        {
            StatusResult result = new StatusResult(Status.NoError);

            try
            {
                XmlDocument netDeviceDoc = new XmlDocument();
                netDeviceDoc.LoadXml(netDeviceObjectXml);

                XmlNamespaceManager nsmgr = new XmlNamespaceManager(netDeviceDoc.NameTable);

                // The namespace is on the first child of the document
                nsmgr.AddNamespace("jalberio", netDeviceDoc.FirstChild.NamespaceURI);

                XmlNodeList list = netDeviceDoc.FirstChild.SelectNodes("jalberio:object", nsmgr);

                string netDeviceItemId = string.Empty;

                // build the object xml
                string objectXml = this.BuildObjectXml(list, null, null, out netDeviceItemId);

                // create the items and FQRs
                this.CreateNetDeviceItems(objectXml);

                // create the value xml
                string deviceDiscoveryId = string.Empty;
                objectXml = this.BuildValueXml(list, nsmgr, ref deviceDiscoveryId);

                // store the values
                result.Code = this.CreateNetDeviceValues(objectXml);

                // Mapping assemblies are created only when the values were stored with NoError.
                if (result.Code == Status.NoError)
                {
                    this.CreateNetDevicePointsMapping(systemId, netDeviceItemId, FdbStoredProcWrapper.NetDeviceActions.AddNetSensor);
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e.ToString(), className, "AddNetDeviceAndPoints");
                result.Code = Status.GeneralError;
                result.Note = e.ToString();
            }

            return result;
        }

        /// <summary>
        /// Modifies the net device to the database
        /// </summary>
        /// <param name="netDeviceObjectXml">the xml of the PSXML objects</param>
        /// <param name="systemId">the system id of hte net device</param>
        /// <param name="parentItemId">the parent id of the item modified</param>
        /// <returns>the result of the add</returns>
        public StatusResult ModifyNetDeviceAndPoints(string netDeviceObjectXml, string systemId, string parentItemId)
        {
            StatusResult result = new StatusResult(Status.NoError);

            try
            {
                XmlDocument netDeviceDoc = new XmlDocument();
                netDeviceDoc.LoadXml(netDeviceObjectXml);

                XmlNamespaceManager nsmgr = new XmlNamespaceManager(netDeviceDoc.NameTable);

                // The namespace is on the first child of the document
                nsmgr.AddNamespace("jalberio", netDeviceDoc.FirstChild.NamespaceURI);

                XmlNodeList list = netDeviceDoc.FirstChild.SelectNodes("jalberio:object", nsmgr);

                // build the object xml
                string objectXml = this.BuildObjectXml(list, null, parentItemId);

                // create the items and FQRs
                this.CreateNetDeviceItems(objectXml);

                // create the value xml
                string deviceDiscoveryId = string.Empty;
                objectXml = this.BuildValueXml(list, nsmgr, ref deviceDiscoveryId);

                // store the values
                result.Code = this.CreateNetDeviceValues(objectXml);

                if (result.Code == Status.NoError)
                {
                    this.CreateNetDevicePointsMapping(systemId, parentItemId, FdbStoredProcWrapper.NetDeviceActions.ModifyNetSensor);
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e.ToString(), className, "ModifyNetDeviceAndPoints");
                result.Code = Status.GeneralError;
                result.Note = e.ToString();
            }

            return result;
        }

        private void CreateNetDevicePointsMapping(string system, string netDeviceItemId, FdbStoredProcWrapper.NetDeviceActions action)
        {
            string errMessage = "";
            this.m_sqlCommand.CommandText = "spu_AddNetDeviceAssemblies";
            this.m_sqlCommand.Parameters.Clear();
            this.m_sqlCommand.Parameters.Add("@SystemId", System.Data.SqlDbType.UniqueIdentifier).Value = new Guid(system);
            this.m_sqlCommand.Parameters.Add("@NetDeviceItemId", System.Data.SqlDbType.UniqueIdentifier).Value = new Guid(netDeviceItemId);
            // "0" is sent for AddNetSensor, and "1" for every other action.
            this.m_sqlCommand.Parameters.Add("@State", System.Data.SqlDbType.NVarChar).Value = action == FdbStoredProcWrapper.NetDeviceActions.AddNetSensor ? "0" : "1";
            this.m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier).Value = sessionId;
            this.m_sqlCommand.Parameters.Add("@ErrorMessage", System.Data.SqlDbType.NVarChar, 512).Direction = System.Data.ParameterDirection.Output;

            this.m_sqlCommand.ExecuteScalar();
            // The output is DBNull when the procedure sets no message, so check it before casting.
            if (m_sqlCommand.Parameters["@ErrorMessage"].Value != System.DBNull.Value)
            {
                errMessage = (string)m_sqlCommand.Parameters["@ErrorMessage"].Value;
            }

            if (errMessage != "")
            {
                Trace.WriteLine(TraceLevel.Error, "spu_AddNetDeviceAssemblies error: " + errMessage, className, "CreateNetDevicePointsMapping");
                // A non-empty message becomes an exception. Both net device callers catch it and
                // report GeneralError with its text.
                throw new Exception("Data base point mapping assembly creation error: " + errMessage);
            }
        }
    }
}
