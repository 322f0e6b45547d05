/*
 * Runs the database's stored procedures and hands their results back as plain values, lists or
 * DataSets. All the instance methods share one SqlCommand held in m_sqlCommand, along with the
 * m_sqlParameter and myReader fields. Each method overwrites the command text, clears the
 * parameters, adds its own, executes, and then reads output parameters or result rows. Because
 * that state is shared, calls must not overlap, and a reader must be closed before the next
 * command runs. A static table maps data type names to numeric ids. The nested FdbAttributeTable
 * loads all attribute rows once so later id lookups can filter them in memory.
 */
namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;

    using SolreTra.Garvevex;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using SolreTra.Garvevex.DataAccess.LocalRequests;
    using SolreTra.GarvevexIII.Constants;

    using TraceLevel = System.Diagnostics.TraceLevel;

    /// <summary>
    /// Class for wrapper FDB stored procedures
    /// </summary>
    public partial class FdbStoredProcWrapper : IFdbStoredProcedures, IDisposable
    {
        #region dsionaries

        /// <summary>
        /// Maps Garvevex 5.0 datatypes to Garvevex 3.0 Ids
        /// </summary>
        private static readonly Dictionary<string, int> dataTypes = new Dictionary<string, int>()
        {
            { "none", 0 },
            { "boolean", 1 },
            { "unsignedLong", 2 },
            { "long", 3 },
            { "float", 4 },
            { "double", 5 },
            { "hexBinary", 32 },
            { "string", 29 },
            { "date", 10 },
            { "time", 11 },
            { "unsignedByte", 16 },
            { "short", 17 },
            { "oid", 20 },
            { "unsignedShort", 18 },
            { "objref", 25 },
            { "enum", 9 },
            { "BACoid", 12 },
            { "list", 21 },
            { "listof", 22 },
            { "array", 23 },
            { "struct", 33 },
            { "structElement", 34 },
            { "attrref", 26 },
            { "numeric", 27 },
            { "bits", 35 } };
        #endregion

        /// <summary>
        /// Get hardware object enumeration set Id
        /// </summary>
        /// <param name="hardwareObjectReference">HardwareObject reference</param>
        /// <param name="primitiveSetId">PrimitiveSetId</param>
        /// <param name="hardwareEnumSet">hardware enumeration set</param>
        public void FDBGetHardwareObjectEnumSetId(string hardwareObjectReference, UInt16 primitiveSetId, out UInt16 hardwareEnumSet)
        {
            // Setting stored procedure
            m_sqlCommand.CommandText = "spu_GetHardwareEnumSet";
            // CommandType is not set here, so this runs with whatever CommandType the shared
            // command was last given.
            m_sqlCommand.Parameters.Clear();
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ItemId", SqlDbType.UniqueIdentifier);
            // The Guid(string) constructor throws on null or on text that is not a GUID, before
            // anything is sent to the database.
            m_sqlParameter.Value = new Guid(hardwareObjectReference);
            m_sqlParameter = m_sqlCommand.Parameters.Add("@InputSetId", SqlDbType.Int);
            m_sqlParameter.Value = primitiveSetId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@OutputSetId", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.Output;
            // Output parameters are filled only after execution, so the read below must come after
            // this call. A NULL output would make the (int) unboxing throw. A value above 65535
            // loses its high bits when narrowed to UInt16 in the default unchecked context.
            m_sqlCommand.ExecuteScalar();

            // Retriveing the Output parameters
            hardwareEnumSet = (UInt16)(int)m_sqlCommand.Parameters["@OutputSetId"].Value;
        }

        /// <summary>
        /// LookupParent
        /// </summary>
        /// <param name="representationName">representation name</param>
        /// <param name="itemId">item Id</param>
        /// <param name="errorMessage">error message</param>
        /// <param name="parentItemId">parent item Id</param>
        /// <returns>
        /// returns of stored procedure
        /// </returns>
        public int FDBLookupParent(string representationName, string itemId, out string errorMessage, out Guid parentItemId)
        {
            // Both out values are set up front, so the branch that is not taken below leaves its
            // value empty instead of unassigned.
            parentItemId = Guid.Empty;
            errorMessage = string.Empty;

            // Setting stored procedure
            m_sqlCommand.CommandText = "spu_GetGarvevexParentId";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            // The session id comes from instance state, so the lookup is scoped to this wrapper's
            // session.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@SessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = this.sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@RepresentationName", SqlDbType.VarChar);
            m_sqlParameter.Value = representationName;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ItemId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(itemId);
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ParentItemId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;
            // The error text is capped at 128 characters by the declared parameter size.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ErrorMessage", SqlDbType.VarChar, 128);
            m_sqlParameter.Direction = ParameterDirection.Output;
            // The ReturnValue direction captures the procedure's RETURN status, which is converted
            // to the result below.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@RETURN_VALUE", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.ReturnValue;

            // Executing stored procedure
            m_sqlCommand.ExecuteScalar();

            // Retriveing the return value
            int result = Convert.ToInt32(m_sqlCommand.Parameters["@RETURN_VALUE"].Value);

            // A non-zero status means failure: only the error text is read, and parentItemId stays
            // Guid.Empty.
            if (result != 0)
            {
                errorMessage = Convert.ToString(m_sqlCommand.Parameters["@errorMessage"].Value);
            }
            else
            {
                // This is a direct unboxing cast, so a NULL parent returned together with status 0
                // would throw InvalidCastException.
                parentItemId = (Guid)m_sqlCommand.Parameters["@ParentItemId"].Value;
            }

            // The status goes back unchanged to the caller, which should treat 0 as success.
            return result;
        }

        /// <summary>
        /// FindItemByClass
        /// </summary>
        /// <param name="classId">class Id</param>
        /// <param name="isLibrary">Item is Library of not</param>
        /// <returns>
        /// Items with out parent
        /// </returns>
        public List<string> FDBFindItemByClass(UInt16 classId, bool isLibrary)
        {
            // The list starts empty, so a class with no matching items yields an empty list and
            // not null.
            List<string> foundItems = new List<string>();

            // Setting stored procedure
            m_sqlCommand.CommandText = "spu_GarvevexFindItemByClass";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            // The bool goes in as a SQL bit, so true is sent as 1 and false as 0.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@isLibrary", SqlDbType.Bit);
            m_sqlParameter.Value = isLibrary;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@classId", SqlDbType.Int);
            m_sqlParameter.Value = classId;

            // Executing the stored procedure
            try
            {
                // The reader is stored in a field so the finally block can close it even if
                // reading throws.
                this.myReader = m_sqlCommand.ExecuteReader();
                if (this.myReader.HasRows)
                {
                    while (this.myReader.Read())
                    {
                        // Rows whose first column is NULL are skipped, so the list can be shorter
                        // than the row count. Duplicates are kept as returned.
                        if (!this.myReader.IsDBNull(0))
                        {
                            // Each GUID is returned as its string form, for example
                            // "1b4e28ba-2fa1-11d2-883f-0016d3cca427".
                            foundItems.Add(this.myReader.GetSqlGuid(0).ToString());
                        }
                    }
                }
            }
            finally
            {
                // To make sure the connection closes, even if there
                // is an error. Then set it to null for garbage collections sake.
                if (this.myReader != null)
                {
                    // The reader has to be closed before the shared connection can run another
                    // command, because a connection normally allows only one open reader at a
                    // time.
                    this.myReader.Close();
                }

                // Clearing the field means later code never finds a reader that has already been
                // closed.
                this.myReader = null;
            }

            return foundItems;
        }

        /// <summary>
        /// lookups name for enumeration set id enum mnumber id
        /// </summary>
        /// <param name="enumSetId"> enumSetId</param>
        /// <param name="enumMemberId"> enumMemberId id</param>
        /// <param name="errorMessage"> error Message</param>
        /// <param name="stdName"> standard name </param>
        /// <returns> returns of stored procedure executed</returns>
        public int FDBLookupNameFromEnum(int enumSetId, int enumMemberId, out string errorMessage, out string stdName)
        {
            // Both out values start empty, so whichever branch is skipped below leaves its output
            // as an empty string.
            stdName = string.Empty;
            errorMessage = string.Empty;

            // Setting Store Procedure
            m_sqlCommand.CommandText = "spu_GetEnumMember";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            // The member id is an int, but it is declared as VarChar, so it is sent as text: 7 is
            // sent as "7".
            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumMemberId", SqlDbType.VarChar);
            m_sqlParameter.Value = enumMemberId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumSetId", SqlDbType.Int);
            m_sqlParameter.Value = enumSetId;
            // The member name is limited to 256 characters by the declared size.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@EnumMemberName", SqlDbType.VarChar, 256);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ErrorMessage", SqlDbType.VarChar, 128);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@RETURN_VALUE", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.ReturnValue;

            // Executing Stored Procedure
            m_sqlCommand.ExecuteScalar();

            // Retriveing the return value
            int result = (int)m_sqlCommand.Parameters["@RETURN_VALUE"].Value;

            // The return value is unboxed directly as int here. A non-zero status leaves stdName
            // empty and fills only the error text.
            if (result != 0)
            {
                errorMessage = Convert.ToString(m_sqlCommand.Parameters["@errorMessage"].Value);
            }
            else
            {
                // Retriveing the Out Param stdName
                stdName = Convert.ToString(m_sqlCommand.Parameters["@EnumMemberName"].Value);
                // Only trailing spaces are removed: "Off   " becomes "Off", and leading spaces are
                // kept.
                stdName = stdName.TrimEnd(new Char[] { ' ' });
            }

            // The procedure's status is passed back; 0 means stdName holds the member name.
            return result;
        }
      
        /// <summary>
        /// DeleteObjectProcedure
        /// </summary>
        /// <param name="strReference">reference</param>
        /// <returns>
        /// status result
        /// </returns>
        private StatusResult DeleteObjectProcedure(string strReference)
        {
            // Setting the store procedure variables
            m_sqlCommand.CommandText = "spu_GarvevexDeleteItems";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            // The delete is scoped to this wrapper's session id as well as the item id.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@sessionId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = this.sessionId;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@itemId", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Value = new Guid(strReference);
            // This error output is NVarChar with 4000 characters, unlike the 128-character VarChar
            // used by the lookups.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@ErrorMessage", SqlDbType.NVarChar, 4000);
            m_sqlParameter.Direction = ParameterDirection.Output;
            m_sqlParameter = m_sqlCommand.Parameters.Add("@RETURN_VALUE", SqlDbType.Int);
            m_sqlParameter.Direction = ParameterDirection.ReturnValue;
            
            // Executing Stored Procedure
            m_sqlCommand.ExecuteScalar();

            // Retrieving the return value
            StatusResult status = new StatusResult();

            // The return value is read as a boxed object, so the comparison below depends on its
            // runtime type.
            object value = m_sqlCommand.Parameters["@RETURN_VALUE"].Value;

            // Equals(0) is true only for a boxed Int32 zero. Any other value, including DBNull,
            // becomes StoredProcReturnedError.
            status.Code = value.Equals(0) ? Status.OK : Status.StoredProcReturnedError;
            // The note is filled on success as well as on failure. A NULL output becomes an empty
            // string through DBNull.ToString.
            status.Note = m_sqlCommand.Parameters["@ErrorMessage"].Value.ToString();

            return status;
        }

        /// <summary>
        /// Gets data type id
        /// </summary>
        /// <param name="type">type</param>
        /// <returns>
        /// returns id
        /// </returns>
        public static int GetDataTypeId(string type)
        {
            // Names missing from the table map to 0, the same id as "none". The default comparer
            // is case-sensitive, so "double" gives 5 but "Double" gives 0. A null name throws
            // ArgumentNullException.
            if (!dataTypes.ContainsKey(type))
            {
                return 0;
            }

            return dataTypes[type];
        }

        /// <summary>
        /// Add object
        /// </summary>
        /// <param name="simple">Simple value</param>
        /// <returns>
        /// Simple values guid
        /// </returns>
        private Guid addValue(bool simple)
        {
            // This neither sets CommandText nor clears parameters. It appends to the command the
            // caller has already prepared, so the caller's setup must come first.
            if (!simple)
            {
                // Add attribute to FDB
                m_sqlParameter = m_sqlCommand.Parameters.Add("@incAttributeId", SqlDbType.Int);
                // The attribute-increment flag is added only for non-simple values, and its value
                // is always 1.
                m_sqlParameter.Value = 1;
            }

            // An ArrayIndex of -1 means there is no index, and in that case the parameter is left
            // out entirely.
            if (this.ArrayIndex != -1)
            {
                m_sqlParameter = m_sqlCommand.Parameters.Add("@ArrayIndex", SqlDbType.Int);
                m_sqlParameter.Value = this.ArrayIndex;
            }

            // The current level field is sent as a smallint.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@level", SqlDbType.SmallInt);
            m_sqlParameter.Value = this.level;

            // m_sqlParameter ends up pointing at this output parameter, and the return statement
            // reads it through that field.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@nAttributeID", SqlDbType.UniqueIdentifier);
            m_sqlParameter.Direction = ParameterDirection.Output;

            m_sqlCommand.ExecuteScalar();

            // This works only because no parameter was added after @nAttributeID. A NULL output
            // would make the Guid cast throw.
            return (Guid)m_sqlParameter.Value;
        }

        /// <summary>
        /// Gets simulation values
        /// </summary>
        /// <param name="systemId">system Id</param>
        /// <returns>
        /// List of simulation values
        /// </returns>
        internal DataSet GetSimulationValues(string systemId)
        {
            // long.MaxValue is only a placeholder. It is replaced whenever verbose tracing is on,
            // and the timing code reads it only in that case.
            long traceStart = long.MaxValue;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    traceStart = PerformanceTimer.CurrentTicks;
                }

                // Setting stored procedure variables
                m_sqlCommand.CommandText = "spu_GetSimulationValues";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();
                m_sqlParameter = m_sqlCommand.Parameters.Add("@SessionId", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = this.sessionId;
                m_sqlParameter = m_sqlCommand.Parameters.Add("@SystemID", SqlDbType.UniqueIdentifier);
                m_sqlParameter.Value = new Guid(systemId);

                // Opening Connection and Executing Stored Procedure
                DataSet results = new DataSet();
                // Fill opens the connection itself if it is closed and closes it again afterwards.
                // An already open connection is left open.
                SqlDataAdapter myDataAdapter = new SqlDataAdapter(m_sqlCommand);
                myDataAdapter.Fill(results);
                // The DataSet is returned before the finally block runs, so the timing log still
                // covers the whole call.
                return results;
            }
            finally
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    long traceEnd = PerformanceTimer.CurrentTicks;
                    // The tick delta divided by 1000.0 is what gets logged as milliseconds. The
                    // "#####.#" format keeps one decimal place, for example 12.345 is shown as
                    // "12.3".
                    double msSoFar = PerformanceTimer.ComputeTickDelta(traceStart, traceEnd) / (1000.0);
                    // Because this runs in finally, the timing line is written even when Fill
                    // throws.
                    Trace.WriteLine(TraceLevel.Verbose, string.Format("Completed in: {0} ms\n\tIn:  Sys={1}", msSoFar.ToString("#####.#"), systemId), className, "GetSimulationValues");
                }
            }
        }

        /// <summary>
        /// writes simulation values
        /// </summary>
        /// <param name="xmlTblValueRows">xml TblValue Rows</param>
        internal void WriteSimulationValues(string xmlTblValueRows)
        {
            // Setting stored procedure variables
            m_sqlCommand.CommandText = "spu_WriteSimulationValues";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            // NText is used so the XML text is not cut to a fixed VarChar length.
            m_sqlParameter = m_sqlCommand.Parameters.Add("@inputXML", SqlDbType.NText);
            m_sqlParameter.Value = xmlTblValueRows;

            // The execution result is ignored. Any failure reaches the caller only as an
            // exception.
            m_sqlCommand.ExecuteScalar();
        }

        /// <summary>
        /// Gets HwInformation
        /// </summary>
        /// <returns>
        /// Gets HwInformation
        /// </returns>
        internal DataSet GetHwPointInformation()
        {
            // The DataSet is created before the try, so the finally block can report a row count
            // even if Fill fails.
            DataSet retVal = new DataSet();
            long traceStart = long.MaxValue;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    traceStart = PerformanceTimer.CurrentTicks;
                }

                // Setting stored procedure variables
                m_sqlCommand.CommandText = "spu_GetHwPointInformation";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();

                // Opening Connection and Executing Stored Procedure
                SqlDataAdapter myDataAdapter = new SqlDataAdapter(m_sqlCommand);
                // Fill adds one DataTable for each result set the procedure returns.
                myDataAdapter.Fill(retVal);

                return retVal;
            }
            finally
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    long traceEnd = PerformanceTimer.CurrentTicks;
                    double msSoFar = PerformanceTimer.ComputeTickDelta(traceStart, traceEnd) / (1000.0);
                    StringBuilder output = new StringBuilder();
                    // The Item slot receives null and prints as empty. The Tables.Count check
                    // prevents an index error when no table was filled, and only the first table's
                    // rows are counted.
                    output.AppendFormat("Completed in: {0} ms\n\tIn:  Item={1}\n\tOut: {2} rows", msSoFar.ToString("#####.#"), null, retVal.Tables.Count == 0 ? "0" : retVal.Tables[0].Rows.Count.ToString());
                    Trace.WriteLine(TraceLevel.Verbose, output.ToString(), className, "GetHwPointInformation");
                }
            }
        }

        /// <summary>
        /// Gets FQRAncestors
        /// </summary>
        /// <param name="itemId">Item Id</param>
        /// <returns>
        /// Gets FQRAncestors List
        /// </returns>
        internal DataSet GetFqrAncestors(string itemId)
        {
            // This is created outside the try so the trace in finally can still count its rows.
            DataSet retVal = new DataSet();
            long traceStart = long.MaxValue;
            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    traceStart = PerformanceTimer.CurrentTicks;
                }

                // Setting stored procedure variables
                m_sqlCommand.CommandText = "spu_GetFQRAncestors";
                m_sqlCommand.CommandType = CommandType.StoredProcedure;
                m_sqlCommand.Parameters.Clear();
                m_sqlParameter = m_sqlCommand.Parameters.Add("@inputItemID", SqlDbType.UniqueIdentifier);
                // A malformed item id throws here, before the procedure runs, and the trace then
                // reports 0 rows.
                m_sqlParameter.Value = new Guid(itemId);

                // Opening Connection and Executing Stored Procedure
                SqlDataAdapter myDataAdapter = new SqlDataAdapter(m_sqlCommand);
                myDataAdapter.Fill(retVal);

                return retVal;
            }
            finally
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    long traceEnd = PerformanceTimer.CurrentTicks;
                    double msSoFar = PerformanceTimer.ComputeTickDelta(traceStart, traceEnd) / (1000.0);
                    StringBuilder output = new StringBuilder();
                    // The row count includes the starting item itself, as the trace text states.
                    output.AppendFormat("Completed in: {0} ms\n\tIn:  Item={1}\n\tOut: {2} rows (including self)", msSoFar.ToString("#####.#"), itemId, retVal.Tables.Count == 0 ? "0" : retVal.Tables[0].Rows.Count.ToString());
                    Trace.WriteLine(TraceLevel.Verbose, output.ToString(), className, "GetFqrAncestors");
                }
            }
        }
        
        /// <summary>
        /// Gets product type
        /// </summary>
        /// <returns>Gets product type</returns>
        internal ProductType GetProductType()
        {
            m_sqlCommand.CommandText = "spu_GetFacilityName";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();

            // The string cast accepts null, which is what ExecuteScalar returns when there are no
            // rows. A DBNull value would throw.
            string facilityName = (string)m_sqlCommand.ExecuteScalar();

            // The comparison is exact and case-sensitive. Anything other than "PCT", including
            // null or "pct", falls through to NAE.
            if (facilityName == "PCT")
            {
                return ProductType.PCT;
            }
            else
            {
                return ProductType.NAE;
            }
        }

        /// <summary>
        /// Closes the connection only if one exists. Close on a connection that is already closed
        /// does nothing, so repeated calls are harmless.
        /// </summary>
        public void Dispose()
        {
            if (this.fdbConn != null)
            {
                this.fdbConn.Close();
            }
        }

        /// <summary>
        /// Cleanup BACnet Exposed Items
        /// </summary>
        internal void CleanupBACnetExposedItems()
        {
            // Setting stored procedure
            m_sqlCommand.CommandText = "spu_CleanupBACnetExposedItems";
            m_sqlCommand.CommandType = CommandType.StoredProcedure;
            m_sqlCommand.Parameters.Clear();
            // The procedure takes no parameters, and whatever it returns is discarded.
            m_sqlCommand.ExecuteScalar();
        }

        /// <summary>
        /// Class for FDB Attribute Table
        /// </summary>
        internal class FdbAttributeTable
        {
            /// <summary>
            /// Contains DataRows for Requested Specifications
            /// </summary>
            private readonly DataTable table;

            #region constants
            /// <summary>
            /// class name fdbattribute table
            /// </summary>
            private const string className = "FdbAttributeTable";
            #endregion

            /// <summary>
            /// Initializes a new instance of the <see cref="FdbAttributeTable"/> class.
            /// </summary>
            /// <param name="command">command name</param>
            internal FdbAttributeTable(SqlCommand command)
            {
                // The whole attribute table is loaded once in the constructor, so each GetIds call
                // filters in memory without another trip to the database.
                DataSet attributeData = new DataSet();

                // Only the text and parameters of the passed command are reset. Its CommandType
                // and connection are used as the caller left them.
                command.CommandText = "spu_GetAllGarvevexAttributes";
                command.Parameters.Clear();

                SqlDataAdapter myDataAdapter = new SqlDataAdapter(command);
                myDataAdapter.Fill(attributeData);
       
                // If the procedure returns no result set, Tables[0] throws
                // IndexOutOfRangeException.
                this.table = attributeData.Tables[0];
            }

            /// <summary>
            /// Gets IDs
            /// </summary>
            /// <param name="classNum">Class Num</param>
            /// <param name="majorVersion">MajorVersion</param>
            /// <param name="minorVersion">MinorVersion</param>
            /// <param name="attrNum">Attribute Number</param>
            /// <returns>
            /// Returns Attributes IDs
            /// </returns>
            internal Guid[] GetIds(string classNum, string majorVersion, string minorVersion, string attrNum)
            {
                // The sequence field is used to ensure proper sorting of Attribute References
                DataRow[] dataRow = this.table.Select(string.Format("classid={0} and major={1} and minor={2} and attr={3}", classNum, majorVersion, minorVersion, attrNum), "seq"); 

                // The filter above is built by formatting the arguments straight into the
                // expression. Inputs "12", "1", "0" and "85" give "classid=12 and major=1 and
                // minor=0 and attr=85", and the matches are sorted by seq in ascending order.
                if (dataRow.Length == 0)
                {
                    // UInt16.Parse throws if attrNum or classNum is not numeric text in the range
                    // 0 to 65535. The enum casts let the warning show names next to the numbers.
                    Trace.WriteLine(TraceLevel.Warning, string.Format("The attribute {0} ({1}) on class {2} ({3}) with Version {4}.{5} is not configurable or archivable in the FDB.", attrNum, (SolreTra.GarvevexIII.Constants.ClassAttr)UInt16.Parse(attrNum), classNum, (SolreTra.GarvevexIII.Constants.ClassId)UInt16.Parse(classNum), majorVersion, minorVersion), className, "CreateSystemFromCIF");
                    // No match returns null, not an empty array, so callers must check for null.
                    return null;
                }

                // The array keeps the seq order from the Select, so position j matches the j-th
                // sorted row.
                Guid[] retVal = new Guid[dataRow.Length];
                
                for (int j = 0; j < dataRow.Length ; j++)
                {
                    // A NULL attributeId in a matching row would make this Guid cast throw.
                    retVal[j] = (Guid)dataRow[j]["attributeId"];
                }

                return retVal;
            }
        }

        /// <summary>
        /// Structure Net Device Actions.
        /// </summary>
        private enum NetDeviceActions
        {
            /// <summary>
            /// With default numbering, AddNetSensor is 0 and ModifyNetSensor is 1.
            /// </summary>
            AddNetSensor,
            ModifyNetSensor
        }
    }
}
