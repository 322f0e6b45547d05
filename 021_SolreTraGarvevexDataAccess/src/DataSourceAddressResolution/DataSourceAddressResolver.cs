/*
 * Resolves which data source serves a function id in a given request mode. Constructors store the
 * function id, data reference, mode and server name, with shorter overloads filling in Unknown
 * mode, an empty server name and a null reference. FindDataSourceLocation must run before the
 * DataSource getter returns anything but null. It fetches the function's details from
 * DataAccessDirectoryService and reads their mode-to-source map.
 */
using System;
using System.Diagnostics;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// This class will resolve the location of the area - LOS Server/Server database where the
    /// actual information(resource) resides.
    /// </summary>
    internal class DataSourceAddressResolver
    {

        private ushort functionId;
        private DataReference dataReference;
        private RequestType requestType;
        private string communicatingServer;
        private DataSource[] dataSource;

        /// <summary>
        /// Default Constructor
        /// </summary>
        internal DataSourceAddressResolver()
        {
        }

        internal DataSourceAddressResolver(ushort functionId, DataReference dataReference, RequestType reqType, string communicatingServer)
        {
            this.functionId = functionId;
            this.dataReference = dataReference;
            this.requestType = reqType;
            this.communicatingServer = communicatingServer;
        }

        internal DataSourceAddressResolver(ushort functionId, DataReference dataReference, RequestType reqType)
            : this(functionId, dataReference, reqType, string.Empty)
        {
        }

        /// <summary>
        /// Without a mode the resolver uses RequestType.Unknown, so FindDataSourceLocation succeeds
        /// only if that mode is mapped for the function.
        /// </summary>
        internal DataSourceAddressResolver(ushort functionId, DataReference dataReference)
            : this(functionId, dataReference, RequestType.Unknown)
        {
        }

        internal DataSourceAddressResolver(ushort functionId)
            : this(functionId, null)
        {
        }

        internal void FindDataSourceLocation()
        {
            CCTFunctionItem functionDetails = DataAccessDirectoryService.GetFunctionDetails(functionId);

            // If this functionId is not defined, Throw ApplicationException
            if (functionDetails == null)
            {
                Trace.WriteLine(TraceLevel.Error, string.Format("This function (id={0}) is not defined in Function.xml in mode {1}", functionId.ToString(), requestType.ToString()), "DataSourceAddressResolver", "FindDataSourceLocation");
                throw new ApplicationException("This function is not defined in Function.xml");
            }

            // Each call replaces any earlier result with a new one-element array, even if the
            // function lists several sources.
            dataSource = new DataSource[1];
            // Get the dataSource for this function 
            try
            {
                // ListDictionary gives null for an unmapped mode, and unboxing that null into
                // DataSource throws, which sends a missing mode to the catch below.
                dataSource[0] = (DataSource)functionDetails.DataSourceMap[requestType];
            }
            catch
            {
                Trace.WriteLine(TraceLevel.Error, string.Format("This function (id={0}) is defined in Function.xml  mode {1} is undefined", functionId.ToString(), requestType.ToString()), "DataSourceAddressResolver", "FindDataSourceLocation");
                throw new ApplicationException("The mode for this function is not defined in Function.xml");
            }
        }

        // Mutator Methods
        internal ushort FunctionId { set { functionId = value; } }
        internal DataReference DataReference { set { dataReference = value; } }
        /// <summary>
        /// A default-constructed resolver needs FunctionId and RequestType set before
        /// FindDataSourceLocation, since the lookup keys on both.
        /// </summary>
        internal RequestType RequestType { set { requestType = value; } }

        // Accessor methods
        internal DataSource[] DataSource { get { return dataSource; } }
    }
}
