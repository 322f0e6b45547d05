using System;
using System.Xml;
using System.Collections;
using System.Collections.Specialized;
using System.Diagnostics;

using SolreTra.Garvevex.DataAccess.FunctionSpecification;


namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    #region CCTFunctionItem
    /// <summary>
    /// One function's configuration: its name, its id, every listed data source, and the map from
    /// request mode to data source.
    /// </summary>
    internal class CCTFunctionItem
	{
        #region Constructors
        internal CCTFunctionItem(ushort functionId, string functionName, DataSource[] dataSource)
        {
            this.functionId = functionId;
            this.functionName = functionName;
            this.dataSource = dataSource;
        }

        internal CCTFunctionItem()
        {
        }
        #endregion Constructors

        #region Properties
        internal ushort FunctionId
        {
            get { return functionId;}
            set { functionId = value;}
        }

        internal string FunctionName
        {
            get { return functionName;}
            set { functionName = value;}
        }

        internal DataSource[] DataSource
        {
            get { return dataSource;}
            set { dataSource = value;}
        }

        /// <summary>
        /// Keyed by RequestType, and each value is a boxed DataSource.
        /// </summary>
        internal ListDictionary DataSourceMap
        {
            get { return dataSourceMap;}
            set {dataSourceMap = value;}
        }
        #endregion Properties

        #region Members

        ushort          functionId;
        string          functionName;
        DataSource[]    dataSource;
        ListDictionary  dataSourceMap;
        #endregion Members
    }
    #endregion CCTFunctionItem

    #region CCTFunctionList
    /// <summary>
    /// Function table read from the configuration file, keyed by ushort function id.
    /// </summary>
    internal class CCTFunctionList
	{
		#region Private Members
		/// <summary>
		/// Data Member to store Key and Value pairs
		/// Key = ushort functionId (Unique functionId per function)
		/// Value = CCTFunctionItem (Function and an array of data sources)
		/// </summary>
        private readonly Hashtable functionTable = new Hashtable();
		#endregion

        #region Constructors

		/// <summary>
		/// Constructor
		/// </summary>
        internal CCTFunctionList()
            
        {
            // Loads the table when the list is built; a bad file throws out of the constructor.
            loadFunctionTable();
        }
        #endregion Constructors

        #region Functions

        // determine who the dataSource is based on function id!
        private void loadFunctionTable()
        {
            string xmlFile = CCTConfiguration.FunctionFile;
            try
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.Load(xmlFile);
                XmlNodeList functionList = xmlDoc.DocumentElement.GetElementsByTagName("FunctionItem");
                // For each function item in Function.xml
                foreach (XmlNode functionNode in functionList)
                {
                    CCTFunctionItem item = new CCTFunctionItem();

                    item.FunctionName = Convert.ToString(functionNode["FunctionName"].InnerText);
                    // FunctionName must match a CCTFunctionId member or Enum.Parse throws. The
                    // cast to ushort gives the table's key type.
                    item.FunctionId = (ushort)Enum.Parse(typeof(CCTFunctionId), item.FunctionName);

                    ArrayList dataSourceList = new ArrayList();
                    ListDictionary dataSourceMap = new ListDictionary();

                    // For each datasource as defined under Function.xml
                    XmlNodeList DataSources = functionNode["DataSourceList"].ChildNodes;
                    foreach (XmlNode DataSource in DataSources)
                    {
                        // get datasource and modeType
                        string dataSourceName = Convert.ToString(DataSource.FirstChild.InnerText);
                        XmlAttributeCollection dataSourceAttributes = DataSource.Attributes;
                        // A data source element without a "mode" attribute throws
                        // NullReferenceException here.
                        string mode = dataSourceAttributes.GetNamedItem("mode").FirstChild.InnerText;
                        // Unknown names of either enum throw ArgumentException, which aborts the
                        // whole load.
                        DataSource dataSourceEnum = (DataSource)Enum.Parse(typeof(DataSource), dataSourceName);
                        RequestType reqType = (RequestType)Enum.Parse(typeof(RequestType), mode);

                        dataSourceList.Add(dataSourceEnum);
                        // Two entries with the same mode in one function make ListDictionary.Add
                        // throw, which fails the whole load.
                        dataSourceMap.Add(reqType, dataSourceEnum);
                    }
                    // Keeps every listed source in file order, including ones for several modes.
                    item.DataSource = new DataSource[dataSourceList.Count];

                    Array.Copy
                        (dataSourceList.ToArray(), dataSourceList.ToArray().GetLowerBound(0), item.DataSource, 
                        item.DataSource.GetLowerBound(0),  dataSourceList.Count);
                    item.DataSourceMap = dataSourceMap;
                       
                    Add(item);
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e, "FunctionList", "loadFunctionTable");
                throw;
            }
        }
        #endregion Functions

        #region Properties
		/// <summary>
		/// This method will all a new CCTFunction to the Function Table
		/// which is the key function since all flows through the connectivity
		/// architecture passess through here.
		/// </summary>
		/// <param name="function">CCTFunctionItem</param>
        internal void Add(CCTFunctionItem function)
        {
            // This adds something to the hashtable in-memory if it doesn't already exist.
            if (functionTable[function.FunctionId] == null)
            {
                functionTable.Add(function.FunctionId, function);
            }
        }
        /// <summary>
        /// This will return a CCTFunctionItem to which this item has been
        /// initialized from @see FunctionItemDocument.xml to be functionId.
        /// </summary>
        /// <value>CCTFunctionItem</value>
        internal CCTFunctionItem this[ushort functionId]
        {
            get
            {
                // Returns null for an unknown id; DataSourceAddressResolver turns that into an
                // ApplicationException.
                return (CCTFunctionItem)functionTable[functionId];
            }
        }
        #endregion Properties
    }
    #endregion CCTFunctionList
}
