/*
 * Wraps one open SQL Server connection and a single shared SqlCommand, and every method reuses
 * that command to run one named stored procedure. Each call sets the procedure name and clears the
 * old parameters. It then adds input and output parameters and either runs the command with
 * ExecuteScalar or fills a DataSet through a SqlDataAdapter, and finally casts the output
 * parameter values back to .NET types. The shared state is the command, any transaction attached
 * to it by FDBSetTransaction, and the session GUID, which several procedures take as input and
 * FDBBertInterface overwrites. Because every call rewrites the same command, two calls running at
 * once on one instance would interfere with each other. Several methods time themselves and write
 * a verbose trace line in a finally block when CCTConfiguration.TraceVerbose is set.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Data;
using System.Diagnostics;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.GarvevexIII.Constants;
using Status = SolreTra.GarvevexIII.Constants.Status;
using GarvevexDataTypes = SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    public partial class FdbStoredProcWrapper: IFdbStoredProcedures, IDisposable
    {

        /// <summary>
        /// The one command every method reconfigures and executes; it comes from the connection
        /// object's DefaultCommand, so its text, type, parameters and transaction carry over from
        /// one call to the next until they are overwritten.
        /// </summary>
        private SqlCommand m_sqlCommand;
        /// <summary>
        /// Scratch holder for the parameter most recently added; it only means something inside the
        /// method that just set it.
        /// </summary>
        private SqlParameter m_sqlParameter;
        private FdbConnection fdbConn;
        private SqlConnection m_sqlConn;
        private Guid sessionGuid = Guid.Empty;
        /// <summary>
        /// Set to this instance in the constructor, so calls made through it reach the explicit
        /// IFdbStoredProcedures implementations in this class.
        /// </summary>
        internal IFdbStoredProcedures procs;

        public Guid sessionId
        {
            get {return sessionGuid;}
            set { sessionGuid = value;}
        }

        private SqlDataReader myReader;
        public SqlDataReader MyReader
        {
            get { return myReader; }
            set { myReader = value; }
        }

        private SqlDataAdapter dataAdapter;
        public SqlDataAdapter DataAdapter
        {
            get { return dataAdapter; }
            set { dataAdapter = value; }
        }

        public SqlCommand M_sqlCommand
        {
            get { return m_sqlCommand; }
            set { m_sqlCommand = value; }
        }

        private const string className = "FdbStoredProcWrapper";

        private int level;
        private int currentAttr = 0;
        private int currentClassId = 0;
        private string currentRef;
        const int BACOID_ATTRIBUTE_REFERENCE_DATA_TYPE = 100;
        const string BACOID_ATTRIBUTE_REFERENCE = "BACoid Attribute Reference";

        int ArrayIndex = -1;
        int LastMemberSequence = -1;

        private char[] dot = new char[] { '.' };

        public const string nsJALBERIO = "http://solretra.example/GarvevexIII/2002/3/Core";

        private DataTable WriteDataTable;
        private DataSet WriteDataSet;
        private DataRow WriteDataRow;
        private ArrayList InstanceGuidList;

        #region Column constants

        public const int BASE = 1;
        public const int CHANGE = 2;
        public const int LATEST = 3;

        //constants for columns in Operation's dataset
        private const int cName = 0;
        /// <summary>
        /// Zero-based column ordinals, so they stay correct only while the result columns keep this
        /// order.
        /// </summary>
        private const int cClassId = 1;
        private const int cMajorVersion = 2;
        private const int cMinorVersion = 3;
        private const int cGarvevexAttributeNumber = 4;
        private const int cDataType = 5;
        private const int cValueBit = 6;
        private const int cValueDateTime = 7;
        private const int cValueFloat = 8;
        private const int cValueInteger = 9;
        private const int cValueString = 10;
        private const int cEnumMemberId = 11;
        private const int cEnumSetId = 12;
        private const int cArrayIndex = 13;
        private const int cMemberSequence = 14;
        private const int cLevel = 15;
        private const int cValueGuid = 16;
    
        // Constants for Columns in RecentMessages
        private const int cLogId = 0;
        private const int cLogApp = 1;
        private const int cLogLevel = 2;
        private const int cLogTime = 3;
        private const int cLogMessage = 4;
    
        // Constants for Columns in Get Reference Name
        private const int dbReferenceName = 0;
        /// <summary>
        /// Ordinals into the reference-name result set; like the groups above, a reordered result
        /// would make each index read a different column.
        /// </summary>
        private const int dbAttributeId = 1;
        private const int dbDataType = 2;
        private const int dbValue1 = 3;
        private const int dbValue2 = 4;
        private const int dbArrayIndex = 5;
        private const int dbMemberSequence = 6;
        private const int dbClassId = 7;
        private const int dbClassVersion = 8;
        private const int dbLevel = 9;
        private const int dbBlockIndex = 10;

        #endregion

        long[] myArray = new long[100];

        #region API
        // <summary> Constructor
        // </summary>

        public FdbStoredProcWrapper()
        {
            // The steps run in this order because the command and the SqlConnection are taken from
            // the FdbConnection only after Open has been called on it.
            fdbConn = new FdbConnection();
            //Begin connection
            fdbConn.Open();
            //get the command object from the connection object 
            m_sqlCommand = fdbConn.DefaultCommand;
            //Obtain the connection from the connection object   
            m_sqlConn = fdbConn.ToSqlConnection(); 
            // Points the interface field back at this instance before the static initializer runs.
            procs = this;
            // Runs last, so the instance it receives already has its open connection and shared
            // command in place.
            FdcStaticData.Initialize(this);
        }


        /// <summary>
        /// The chained parameterless constructor runs first, so FdcStaticData.Initialize sees the
        /// session still as Guid.Empty, and the given session is stored only afterwards.
        /// </summary>
        public FdbStoredProcWrapper(Guid sessionId): this()
        {
            sessionGuid = sessionId;
        }


        const string EmptyGuid = "00000000000000000000000000000000";

        /// <summary>
        /// The transaction is started on the wrapper's own connection; commands join it only after
        /// the caller passes it to FDBSetTransaction.
        /// </summary>
        public SqlTransaction FDBBeginTransaction()
        {
            SqlTransaction transactionObj;
            transactionObj = m_sqlConn.BeginTransaction();
            return transactionObj;
        }

        public void FDBCommitTransaction(SqlTransaction transObj)
        {
            transObj.Commit();
        }

        public void FDBRollbackTransaction(SqlTransaction transObj)
        {
            transObj.Rollback();
        }

        /// <summary>
        /// A null argument is ignored, which leaves any transaction already on the shared command
        /// in place.
        /// </summary>
        public void FDBSetTransaction(SqlTransaction transObj)
        {
            if (transObj != null)
            {
                // The connection is assigned again together with the transaction because
                // SqlCommand requires its transaction to belong to its own connection.
                m_sqlCommand.Connection = m_sqlConn;
                m_sqlCommand.Transaction = transObj;
            }
        }

        /// <summary>
        /// Reflects only what is attached to the shared command, whether FDBSetTransaction put it
        /// there or something else did.
        /// </summary>
        public bool HasTransaction
        {
            get { return (m_sqlCommand.Transaction != null); }
        }


        #region T3000Objects

        #region Fill Datasets
        /// <summary>
        /// Returns the rows of spu_GetReferenceNameMultiple for one parent GUID and throws if the
        /// first table lacks any of the itemId, classId or instanceId columns. A malformed
        /// rootItemId makes the Guid constructor throw before any database call is made.
        /// </summary>
        DataSet IFdbStoredProcedures.FDBGetFQRChildren(string rootItemId)
        {
           // Fill this instance of the dataset
            DataSet myDataSet = new DataSet();

            // This start value is read only when verbose tracing is on, and in that case it is
            // replaced by the real tick count just below.
            long time = long.MaxValue;
            try
            {
                // get the start time of the function call
                if (CCTConfiguration.TraceVerbose) time = PerformanceTimer.CurrentTicks;


                m_sqlCommand.CommandText = "spu_GetReferenceNameMultiple";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                // Clearing is required because the command is shared; otherwise the previous
                // call's parameters would be sent to this procedure as well.
                m_sqlCommand.Parameters.Clear();
                m_sqlParameter = m_sqlCommand.Parameters.Add("@parentId", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(rootItemId);
                //pull back children
                SqlDataAdapter myAdapter = new SqlDataAdapter(m_sqlCommand);
                // Fill places the first result set in Tables[0], which the column checks and the
                // trace line below both read.
                myAdapter.Fill(myDataSet);

                //validate that the expected columns were returned
                if (! myDataSet.Tables[0].Columns.Contains("itemId"))
                    throw new ApplicationException(string.Format("FDBGetFQRChildren did not return an expected column named {0}. Something is fundamentally wrong with this configuration.", "itemId"));
                if (! myDataSet.Tables[0].Columns.Contains("classId"))
                    throw new ApplicationException(string.Format("FDBGetFQRChildren did not return an expected column named {0}. Something is fundamentally wrong with this configuration.", "classId"));
                if (! myDataSet.Tables[0].Columns.Contains("instanceId"))
                    throw new ApplicationException(string.Format("FDBGetFQRChildren did not return an expected column named {0}. Something is fundamentally wrong with this configuration.", "instanceId"));
               

                return myDataSet;
            }
            finally
            {
                // if tracing record the the delta time and the message
                if (CCTConfiguration.TraceVerbose)
                {
                    // The tick delta is divided by 1000.0 before being reported as milliseconds.
                    double msDelta = PerformanceTimer.ComputeTickDelta(time, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Parent={1} \n\tOut: Returned {2} Rows", msDelta, rootItemId, myDataSet.Tables[0].Rows.Count),
                        className, "FDBGetFQRChildren");
                }
            }
        }

        /// <summary>
        /// Takes no parameters, yet still clears the collection so that leftover parameters from an
        /// earlier call are not passed to spu_ReadModifiedModuleHistory.
        /// </summary>
        internal DataSet FDBGetModuleHistory()
        {
            // Fill this instance of the dataset
            DataSet myDataSet = new DataSet();

            m_sqlCommand.CommandText = "spu_ReadModifiedModuleHistory";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            SqlDataAdapter myAdapter = new SqlDataAdapter(m_sqlCommand);
            myAdapter.Fill(myDataSet);

            return myDataSet;

        }

		internal System.Data.DataSet FDBGetReferencedObjectsBacoids()
		{
            // Fill this instance of the dataset
            DataSet myDataSet = new DataSet();

            m_sqlCommand.CommandText = "spu_GetReferencedObjectsBacoids";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
			
			// Always sends the fixed value 3 as @type; callers have no way to change it.
			m_sqlCommand.Parameters.Add(new SqlParameter("@type", SqlDbType.Int) { Value = 3 });

            SqlDataAdapter myAdapter = new SqlDataAdapter(m_sqlCommand);
            myAdapter.Fill(myDataSet);

            return myDataSet;
		
		}

        /// <summary>
        /// Returns the maximum count and fills the two ref arguments, all read from output
        /// parameters of spu_GetSystemObjectMax after it has run.
        /// </summary>
        internal ushort FDBGetDeviceMaxObjectCount(string fieldControllerName, ref ushort maxSimBacoids, ref uint maxSimMemory)
        {
            m_sqlCommand.CommandText = "spu_GetSystemObjectMax";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            // The value is declared as VarChar of size 400, so SqlParameter truncates a longer
            // name before sending it.
            m_sqlCommand.Parameters.Add("@FieldControllerName", SqlDbType.VarChar, 400).Value = fieldControllerName;

            m_sqlCommand.Parameters.Add("@MaxCount", SqlDbType.Int).Direction = ParameterDirection.Output;

            m_sqlCommand.Parameters.Add("@SimMaxBacnetOids", SqlDbType.Int).Direction = ParameterDirection.Output;
            m_sqlCommand.Parameters.Add("@SimMaxControllerMemCount", SqlDbType.Int).Direction = ParameterDirection.Output;

            // ExecuteScalar is used only to run the procedure; its return value is discarded, and
            // the output parameters hold the values once it completes.
            m_sqlCommand.ExecuteScalar();

            // Each output is unboxed as int and then narrowed, so a DBNull output throws
            // InvalidCastException. In the default unchecked context an out-of-range value wraps,
            // for example 70000 becomes 4464 as a ushort.
            maxSimBacoids = (ushort)(int)m_sqlCommand.Parameters["@SimMaxBacnetOids"].Value;
            maxSimMemory = (uint)(int)m_sqlCommand.Parameters["@SimMaxControllerMemCount"].Value;
 
            return (ushort)(int)m_sqlCommand.Parameters["@MaxCount"].Value;
        }

        internal ushort FDBUpgradeModule(string module)
        {
            // CommandType is not set here, so this call runs with whatever type the shared command
            // already has from the constructor or an earlier call; the same holds for the other
            // methods in this file that skip it.
            m_sqlCommand.CommandText = "spu_UpgradeModule";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemid", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(module);
            m_sqlParameter = m_sqlCommand.Parameters.Add("@status", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();
            // The status is narrowed from int to ushort the same way as in
            // FDBGetDeviceMaxObjectCount, and a DBNull status throws.
            return (ushort)(int)m_sqlCommand.Parameters["@status"].Value;
        }

        internal void FDBUpgradeMisc(double toolVersion, double cafVersion)
        {
            // Sends the session and the two version numbers as Float parameters and returns
            // nothing; any failure reaches the caller as an exception.
            m_sqlCommand.CommandText = "spu_UpgradeMisc";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@toolVersion", System.Data.SqlDbType.Float);
            m_sqlParameter.Value = toolVersion;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@cafVersion", System.Data.SqlDbType.Float);
            m_sqlParameter.Value = cafVersion;

            m_sqlCommand.ExecuteScalar();
 
        }
        #endregion

        #region Enumerations

        /// <summary>
        /// Returns whatever spu_GetEnumValues selects for the given number, id and text, scoped to
        /// the current session.
        /// </summary>
        internal DataSet FDBGetEnumValues(int emumNumber, int enumId, string text)
        {
            // Fill this instance of the dataset
            DataSet myDataSet = new DataSet();

            m_sqlCommand.CommandText = "spu_GetEnumValues";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumNumber", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = emumNumber;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumId", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = enumId;
            // No size is given, so the parameter size is inferred from the length of text.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumText", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = text;                
            
            SqlDataAdapter myAdapter = new SqlDataAdapter(m_sqlCommand);
            myAdapter.Fill(myDataSet);

            return myDataSet;

        }
        #endregion

        #region Controller Usage
        /// <summary>
        /// Turns the object count and its limit into a percentage and returns that percentage as
        /// the only element of a new list.
        /// </summary>
        internal GarvevexDataTypes.GarvevexList FDBGetControllerUsage(string systemId)
        {         
            //Declarations
            Single ctrlUsage = 0;
            
            m_sqlCommand.CommandText = "spu_GetSystemObjectCount";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(systemId);
            m_sqlParameter = m_sqlCommand.Parameters.Add("@Count", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@MaxCount", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            //Count of objects
            int count = (int)m_sqlCommand.Parameters["@Count"].Value;
            int maxCount = (int)m_sqlCommand.Parameters["@MaxCount"].Value;

            //Compute the controller Usage
            if (count != 0 && maxCount != 0)
                ctrlUsage = count * 100f / maxCount;

            // Create new list of GarvevexList objects.
            var myList = new GarvevexDataTypes.GarvevexList();
            ((GarvevexDataTypes.GarvevexCollection)myList).Add(ctrlUsage);
                                
            return myList;
        }

        /// <summary>
        /// Resolve control seq. when we already know a reference corresponds to a device. 
        /// Returns the reference if not a device, otherwise returns control seq
        /// </summary>
        public virtual string FDBResolveControlSeq(string reference, out string deviceReference)
        {
            // Both results start as empty strings because the finally block reads them, and they
            // must be definitely assigned on every path, including when the command throws.
            string result = "";
            deviceReference = "";

            long time = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
                time = PerformanceTimer.CurrentTicks;
            try
            {

                m_sqlCommand.CommandText = "spu_GarvevexResolveControlSequence";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();
                m_sqlParameter = m_sqlCommand.Parameters.Add("@SessionId", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@Reference", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(reference);
                m_sqlParameter = m_sqlCommand.Parameters.Add("@ReturnReference", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@DeviceReference", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@IsSystem", System.Data.SqlDbType.Bit);
                m_sqlParameter.Direction = ParameterDirection.Output;


                // When the procedure finishes, it has set @ReturnReference, @DeviceReference and
                // @IsSystem as outputs.
                m_sqlCommand.ExecuteScalar();

                // if the input was a system, return the instanceid/reference otherwise put the passed in reference into output reference
                if ((bool)m_sqlCommand.Parameters["@IsSystem"].Value)
                {
                    result = ((Guid)m_sqlCommand.Parameters["@ReturnReference"].Value).ToString();
                }
                else
                {
                    result = reference;
                }

                // The device reference is optional; when the procedure leaves it null, the out
                // value stays the empty string.
                if (m_sqlCommand.Parameters["@DeviceReference"].Value != DBNull.Value)
                    deviceReference = ((Guid)m_sqlCommand.Parameters["@DeviceReference"].Value).ToString();


                return result;
            }
            finally
            {
                // if tracing record the the delta time and the message
                if (CCTConfiguration.TraceVerbose)
                {
                    double msDelta = PerformanceTimer.ComputeTickDelta(time, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Ref={1}\n\tOut: Ref={2} Dev={3}", msDelta.ToString("#####.#"), reference, result, deviceReference),
                        className, "FDBResolveControlSeq");
                }
            }
        }

        internal string FDBFindControlSequence(string reference, out string deviceReference)
        {

            string result = "";
            deviceReference = "";


            long time = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
                time = PerformanceTimer.CurrentTicks;
            try
            {

                m_sqlCommand.CommandText = "spu_GarvevexResolveControlSequence";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();
                m_sqlParameter = m_sqlCommand.Parameters.Add("@SessionId", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = sessionId;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@Reference", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(reference);
                m_sqlParameter = m_sqlCommand.Parameters.Add("@ReturnReference", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@DeviceReference", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@IsSystem", System.Data.SqlDbType.Bit);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlCommand.ExecuteScalar();
                // Unlike the resolve variant, this makes no check first, so a DBNull
                // @ReturnReference throws InvalidCastException here.
                result = ((Guid)m_sqlCommand.Parameters["@ReturnReference"].Value).ToString();

                if (m_sqlCommand.Parameters["@DeviceReference"].Value != DBNull.Value)
                    deviceReference = ((Guid)m_sqlCommand.Parameters["@DeviceReference"].Value).ToString();

            }
            finally
            {
                // if tracing record the the delta time and the message
                if (CCTConfiguration.TraceVerbose)
                {
                    double msDelta = PerformanceTimer.ComputeTickDelta(time, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Ref={1}\n\tOut: Ref={2} Dev={3}", msDelta.ToString("#####.#"), reference, result, deviceReference),
                        className, "FDBFindControlSequence");
                }
            }

            // The return sits after the try/finally, so on success the trace line is written
            // before the value goes back.
            return result;
        }

        /// <summary>
        /// Reads the communication values for one item entirely through output parameters and
        /// narrows each one into its out argument.
        /// </summary>
        public void FDBCommissioningCommunicationData(string reference, out short ClassId, out int Instance, out ushort MacAddress, out Guid DeviceGuid, out ushort JalberioClassId)
        {
            // All outputs are zeroed first because the finally trace reads ClassId, Instance and
            // MacAddress, and C# requires them to be definitely assigned even when the command
            // throws.
            ClassId = 0;
            Instance = 0;
            MacAddress = 0;
            JalberioClassId = 0;
            DeviceGuid = Guid.Empty;

            long time = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
                time = PerformanceTimer.CurrentTicks;
            try
            {
                m_sqlCommand.CommandText = "spu_GetCommissioningCommunicationData";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();
                m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(reference);
                m_sqlParameter = m_sqlCommand.Parameters.Add("@bacnetClass", System.Data.SqlDbType.Int);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@bacnetInstance", System.Data.SqlDbType.Int);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@macAddress", System.Data.SqlDbType.Int);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@deviceGuid", System.Data.SqlDbType.UniqueIdentifier);
                m_sqlParameter.Direction = ParameterDirection.Output;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@jalberioClass", System.Data.SqlDbType.Int);
                m_sqlParameter.Direction = ParameterDirection.Output;

                m_sqlCommand.ExecuteScalar();

                // Each int output is unboxed and then narrowed; a DBNull in any of them throws,
                // and outputs assigned before the failing one keep the values already read.
                ClassId = (short)(int)m_sqlCommand.Parameters["@bacnetClass"].Value;
                Instance = (int)m_sqlCommand.Parameters["@bacnetInstance"].Value;
                MacAddress = (ushort)(int)m_sqlCommand.Parameters["@macAddress"].Value;
                DeviceGuid = (Guid)m_sqlCommand.Parameters["@deviceGuid"].Value;
                JalberioClassId = (ushort)(int)m_sqlCommand.Parameters["@jalberioClass"].Value;
            }
            finally
            {
                // if tracing record the the delta time and the message
                if (CCTConfiguration.TraceVerbose)
                {
                    double msDelta = PerformanceTimer.ComputeTickDelta(time, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\n\tIn:  Ref={1}  \n\tOut:#classid={2} #instance={3} mac address#s={4}", msDelta.ToString("#####.#"), reference, ClassId, Instance, MacAddress),
                        className, "FDBCommissioningCommunicationData");
                }
            }
        }

        /// <summary>
        /// Never throws. Any exception from CloneGarvevexItems becomes a result with Code
        /// IOE_GENERAL_ERROR and the full exception text in Note, and the error is also traced.
        /// </summary>
        GarvevexDataTypes.StatusResult IFdbStoredProcedures.FDBCloneGarvevexItem(string sReference, string dReference, CloneType type, string data)
        {
            GarvevexDataTypes.StatusResult result = new GarvevexDataTypes.StatusResult(0);
            try
            {
                result = CloneGarvevexItems(sReference, dReference, type, data);
            }
            catch (Exception e)
            {
                // Only Note and Code are set on the initial StatusResult(0); its other values stay
                // as the constructor made them.
                result.Note = e.ToString();
                Trace.WriteLine(TraceLevel.Error, e.ToString(), className, "FDBCloneGarvevexItem");
                result.Code = Status.IOE_GENERAL_ERROR;
            }

            return result;

        }

        #endregion Controller Usage

        #region BERT Interface

        /// <summary>
        /// Sends the system and bus-device settings, then returns the new system id as a string. On
        /// the way it passes the procedure's error message back through errorMessage and stores the
        /// returned session in sessionId.
        /// </summary>
        public string FDBBertInterface(string systemName, string systemType, string systemConfiguration, string systemOfUnits, string selection, string fcBusDeviceLibraryId, string fcBusDeviceName, int fcBusDeviceAddress, int fcBusDeviceBacoid, int fcBusDeviceLocalization, string nameAddressList, ref string errorMessage)
        {
            m_sqlCommand.CommandText = "spuBertInterface";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemName", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = systemName;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemType", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = systemType;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemOfUnits", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = systemOfUnits;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemConfiguration", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = systemConfiguration;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SelectionDoc", System.Data.SqlDbType.NText);
            m_sqlParameter.Value = selection;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@FcBusDeviceLibraryId", System.Data.SqlDbType.UniqueIdentifier);
            // A malformed fcBusDeviceLibraryId makes the Guid constructor throw before the
            // procedure runs.
            m_sqlParameter.Value = new Guid(fcBusDeviceLibraryId);
            m_sqlParameter = m_sqlCommand.Parameters.Add("@FcBusDeviceName", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = fcBusDeviceName;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@FcBusDeviceAddress", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = fcBusDeviceAddress;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@FcBusDeviceBacoidNumber", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = fcBusDeviceBacoid;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@FcBusDeviceLocalization", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = fcBusDeviceLocalization;

            // An empty list leaves @NameAddressList out of the call entirely instead of sending an
            // empty string.
            if (nameAddressList != "")
            {
                m_sqlParameter = m_sqlCommand.Parameters.Add("@NameAddressList", System.Data.SqlDbType.NVarChar);
                m_sqlParameter.Value = nameAddressList;
            }



            // The error message output is limited to 256 characters by the declared size.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ErrorMessage", System.Data.SqlDbType.NVarChar, 256);
            m_sqlParameter.Direction = ParameterDirection.Output;
            // @SessionId is an output here, not an input, so this procedure creates the session
            // rather than using the stored one.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SessionId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemId", System.Data.SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // The error message output may be DBNull when the procedure sets none, in which case
            // an empty message is returned.
            errorMessage = Convert.ToString(m_sqlCommand.Parameters["@ErrorMessage"].Value);
            // Overwrites the shared session, so every later call on this instance that sends
            // @sessionId uses the session returned here.
            sessionId = (Guid)m_sqlCommand.Parameters["@SessionId"].Value;

            // A DBNull @SystemId fails this cast, and in that case the session above has already
            // been replaced.
            return ((Guid)m_sqlCommand.Parameters["@SystemId"].Value).ToString();

        }

        /// <summary>
        /// Sends the preference text with a numeric type and returns the procedure's integer
        /// status, narrowed first to ushort and then to Status.
        /// </summary>
        public Status FDBBertSignalPreferences(ushort type, string BertSignalPreferences)
        {
            m_sqlCommand.CommandText = "spuBertSignalPreferences";
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@Type", System.Data.SqlDbType.Int);
            m_sqlParameter.Value = type;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SignalPreferences", System.Data.SqlDbType.NVarChar);
            m_sqlParameter.Value = BertSignalPreferences;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@Status", System.Data.SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // The int is narrowed to ushort before the enum cast, so a value above 65535 wraps in
            // an unchecked context instead of mapping directly.
            return (Status)(ushort)(int)m_sqlCommand.Parameters["@Status"].Value;
        }
        #endregion BERT Interface

        /// <summary>
        /// Adds timing and tracing around DeleteObjectProcedure; its result or exception passes
        /// through unchanged.
        /// </summary>
        GarvevexDataTypes.StatusResult IFdbStoredProcedures.FDBDeleteObject(string strReference)
        {
            long time = long.MaxValue;
            if (CCTConfiguration.TraceVerbose)
                time = PerformanceTimer.CurrentTicks;
            try
            {
                // The finally block still runs after this return, so the trace line covers both
                // successful and failing deletes.
                return DeleteObjectProcedure(strReference);
            }
            finally
            {
                // if tracing record the the delta time and the message
                if (CCTConfiguration.TraceVerbose)
                {
                    double msDelta = PerformanceTimer.ComputeTickDelta(time, PerformanceTimer.CurrentTicks) / 1000.0;
                    Trace.WriteLine(TraceLevel.Verbose,
                        string.Format("Completed in: {0} ms\nRef={1}", msDelta, strReference),
                        className, "FDBDeleteObject");
                }
            }
        }

        #endregion T3000Objects
        #endregion
    }
}
