using System;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using System.Collections.Specialized;
using SolreTra.Garvevex.DataAccess;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// This class  will define a single informatin for a function.
    /// This will contain the FunctionName, and various data sources on which the functions are defined.
    /// </summary>
    internal class CCTFunctionItem
    {
        /// <summary>
        /// Instantiates  a CCTFunctionItem 
        /// </summary>
        /// <param name="functionId">Unique function id</param>
        /// <param name="functionName">Name of the function</param>
        /// <param name="dataSource">Array of DataSources for the function as DataSource Enums.</param>

        internal CCTFunctionItem(ushort functionId, string functionName, DataSource[] dataSource)
        {
            this.functionId = functionId;
            this.functionName = functionName;
            // Keeps the array passed in, so later changes the caller makes to it show through
            // DataSource.
            this.dataSource = dataSource;        
        }

        /// <summary>
        /// Default Constructor
        /// </summary>
        internal CCTFunctionItem()
        { 
        }

        /// <summary>
        /// Accessor and Mutator for function Id.
        /// </summary>
        internal ushort FunctionId
        {
            get { return functionId;}
            set { functionId = value;}
        }

        /// <summary>
        /// Accessor and Mutator for function name.
        /// </summary>
        internal string FunctionName
        {
            get { return functionName;}
            set { functionName = value;}
        }

        /// <summary>
        /// Accessor and Mutator for data sources.
        /// </summary>
        internal DataSource[] DataSource
        {
            // The order follows the DataSourceList in Function.xml, and the same source may appear
            // more than once under different modes.
            get { return dataSource;}
            set { dataSource = value;}
        }

        /// <summary>
        /// Accessor and Mutator for the map of request modes to data sources.
        /// </summary>
        internal ListDictionary DataSourceMap
        {
            // Keys are RequestType and values are DataSource, both boxed; a mode with no entry
            // reads as null. Stays null for an item built with either constructor until the setter
            // runs.
            get { return dataSourceMap; }
            set { dataSourceMap = value; }
        }

        private ushort functionId;
        private string functionName;
        private DataSource[] dataSource;
        private ListDictionary dataSourceMap;
    }
}
