/*
 * Works out which data source serves a function in a given request mode. A caller builds it with a
 * function id and, optionally, a data reference, request type and server, then calls
 * FindDataSourceLocation. That method looks the function up through DataAccessDirectoryService and
 * picks the source mapped to the request type. The DataSource property then returns the result as
 * a one-element array.
 */
using System;
using System.Diagnostics;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    #region DataSourceAddressResolver

    internal class DataSourceAddressResolver
    {
        #region Constructors
        internal DataSourceAddressResolver() { }

        internal DataSourceAddressResolver(ushort functionId, DataReference dataReference, RequestType reqType, string communicatingServer)
        {
            this.functionId = functionId;
            this.dataReference = dataReference;
            requestType = reqType;
            this.communicatingServer = communicatingServer;

        }
        internal DataSourceAddressResolver(ushort functionId, DataReference dataReference, RequestType reqType)
            :this(functionId,dataReference,reqType,String.Empty)
        {
        }
        /// <summary>
        /// Defaults the mode to RequestType.Unknown, so the lookup succeeds only if the function
        /// file maps a mode named Unknown for this function.
        /// </summary>
        internal DataSourceAddressResolver(ushort functionId, DataReference dataReference)
            :this(functionId,dataReference,RequestType.Unknown)
        {
        }

        /// <summary>
        /// Passes a null data reference, so only the function id and the Unknown mode reach the
        /// lookup.
        /// </summary>
        internal DataSourceAddressResolver(ushort functionId)
            :this(functionId,null)
        {
        }
        #endregion Constructors

        #region Functions
        /// <summary>
        /// This method finds the data source location based on the modeled value that is 
        /// set by the user. There is no location auto detection mechanism currently implemented here.
        /// </summary>
        internal void FindDataSourceLocation()
        {
            CCTFunctionItem function;
            function = DataAccessDirectoryService.GetFunctionDetails(functionId);
            if (function == null)
            {
                // The error is traced before throwing, so the log keeps the numeric id and mode
                // that the exception message leaves out.
                Trace.WriteLine(TraceLevel.Error, String.Format("This function (id={0}) is not defined in Function.xml in mode {1}", functionId.ToString(), requestType.ToString()) ,
                    "DataSourceAddressResolver","FindDataSourceLocation");
                throw new ApplicationException("This function is not defined in Function.xml");
            }
            // The array is created before the lookup. If the lookup throws, DataSource still
            // returns one element holding the default value 0 (MceRequest) rather than null.
            dataSource = new DataSource[1];
            try
            {
                // ListDictionary returns null for a mode that is not in the map, and unboxing null
                // into the enum throws. The catch below turns that into the missing-mode error.
                dataSource[0] = (DataSource)function.DataSourceMap[requestType];
            }
            catch
            {
                Trace.WriteLine(TraceLevel.Error, String.Format("This function (id={0}) is defined in Function.xml  mode {1} is undefined", functionId.ToString(), requestType.ToString()),
                    "DataSourceAddressResolver", "FindDataSourceLocation");
                throw new ApplicationException("The mode for this function is not defined in Function.xml");
            }
        }
        #endregion Functions

        #region Properties

        /// <summary>
        /// These setters are write-only. They let a caller change the inputs between lookups before
        /// calling FindDataSourceLocation again.
        /// </summary>
        internal ushort FunctionId
        {
            set { functionId = value; }
        }

        internal DataReference DataReference
        {
            set { dataReference = value;}
        }

        internal RequestType RequestType
        {
            set { requestType = value; }
        }

        /// <summary>
        /// Null until FindDataSourceLocation has run at least once.
        /// </summary>
        internal DataSource[] DataSource
        {
            get {return dataSource;}
        }

        #endregion Properties

        #region Private data members
        ushort functionId;
        DataReference dataReference;
        RequestType requestType;
        string communicatingServer;
       
        DataSource[] dataSource;
        #endregion Private data members
    }
    #endregion DataSourceAddressResolver
}
