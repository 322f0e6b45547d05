/*
 * Maps data source names to the assembly and class that implement them, read from the
 * DataSourceAssemblyItem elements of the configured function file. Each constructor call reloads
 * the file, but the table is static. Every instance therefore shares one table, and Add keeps the
 * entries from earlier loads.
 */
using System;
using System.Xml;
using System.Collections;
using System.Diagnostics;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    #region DataSourceAssmeblyItem

    /// <summary>
    /// DataSourceType is never filled in by the loader here. Only the assembly and class names come
    /// from the file.
    /// </summary>
    internal class DataSourceAssemblyItem
    {
        internal string AssemblyName 
        {
            get {return assemblyName;}
            set {assemblyName = value;}
        }

        internal string ClassName
        {
            get {return className;}
            set {className = value;}
        }

        internal Type DataSourceType
        {
            get {return dataSourceType;}
            set {dataSourceType = value;}
        }

        private string assemblyName;
        private string className;
        private Type dataSourceType;
    }
    #endregion DataSourceAssmeblyItem


    #region DataSourceAssmeblyList

    internal class DataSourceAssemblyList
    {
        internal DataSourceAssemblyList()
        {
           loadDataSourceAssemblyTable();
        }

        private void loadDataSourceAssemblyTable()
        {
            // FunctionFile is general Function Configuration File
            string xmlFile  = CCTConfiguration.FunctionFile;
          
            try
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.Load(xmlFile);
                // GetElementsByTagName matches elements at any depth under the root, not only its
                // direct children.
                XmlNodeList functionList = xmlDoc.DocumentElement.GetElementsByTagName("DataSourceAssemblyItem");


                // For each data source assembly item in Function.xml
                foreach (XmlNode functionNode in functionList)
                {
                    DataSourceAssemblyItem item = new DataSourceAssemblyItem();
                    // A missing child element makes the indexer return null, and InnerText then
                    // throws. Items added before the failing one stay in the shared table.
                    string strDataSourceName = Convert.ToString(functionNode["DataSourceName"].InnerText);
                    item.AssemblyName = Convert.ToString(functionNode["AssemblyName"].InnerText);
                    item.ClassName = Convert.ToString(functionNode["ClassName"].InnerText);
                    Add(strDataSourceName, item);
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e, "DataSourceAssemblyList", "loadDataSourceAssemblyTable");
                // A bare throw rethrows the original exception with its stack trace after it has
                // been traced.
                throw;
            }
        }

        /// <summary>
        /// A name that is already present is skipped without error, so the first entry loaded wins.
        /// Keys are compared as case-sensitive strings.
        /// </summary>
        internal void Add(String dataSourceName , DataSourceAssemblyItem dataSourceItem)
        {
            // If item does not already exist in the table, add it
            if (dataSourceAssemblyTable[dataSourceName] == null)
            {
                dataSourceAssemblyTable.Add(dataSourceName, dataSourceItem);
            }
        }

       internal DataSourceAssemblyItem this[string dataSourceName]
        {
            get
            {
                // Returns null for a name that was never loaded.
                return (DataSourceAssemblyItem)dataSourceAssemblyTable[dataSourceName];
            }
        }

        private static readonly Hashtable dataSourceAssemblyTable = new Hashtable();
    }
    #endregion DataSourceAssmeblyList
}
