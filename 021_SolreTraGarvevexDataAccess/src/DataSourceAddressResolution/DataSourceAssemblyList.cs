using System.Collections;
using System.Xml;
using System;
using System.Diagnostics;
using SolreTra.Garvevex.DataAccess;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// This class is a collection of DataSourceAssemblyItems
    /// </summary>
    class DataSourceAssemblyList
    {
        /// <summary>
        /// Static, so every instance shares one table and each constructor call re-reads
        /// Function.xml into it.
        /// </summary>
        private static readonly Hashtable dataSourceAssemblyTable = new Hashtable();

        internal DataSourceAssemblyList()
        {
            loadDataSourceAssemblyTable();
        }
        private void loadDataSourceAssemblyTable()
        {

            // Get the path to the Function xml file
            string functionFile = CCTConfiguration.FunctionFile;
            try
            {
                // load Function.xml file 
                XmlDocument functionFileDocument = new XmlDocument();
                functionFileDocument.Load(functionFile);

                // Extract the Data Source Assembly Item LIST
                XmlNodeList dataSourceAssemblyNodeList = functionFileDocument.DocumentElement.GetElementsByTagName("DataSourceAssemblyItem");
            
                // Items added before a failing node stay in the shared table after the exception.
                foreach (XmlNode dataSourceAssemblyNode in dataSourceAssemblyNodeList)
                {
                    DataSourceAssemblyItem dataSourceAssemblyItem = new DataSourceAssemblyItem();
                    // If the DataSourceName, AssemblyName or ClassName child is missing, the
                    // indexer returns null and InnerText throws; the catch logs and rethrows,
                    // ending the load.
                    string dataSourceName = Convert.ToString(dataSourceAssemblyNode["DataSourceName"].InnerText);
                    dataSourceAssemblyItem.AssemblyName = Convert.ToString(dataSourceAssemblyNode["AssemblyName"].InnerText);
                    dataSourceAssemblyItem.ClassName = Convert.ToString(dataSourceAssemblyNode["ClassName"].InnerText);
                    Add(dataSourceName, dataSourceAssemblyItem);
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e, "DataSourceAssemblyList", "loadDataSourceAssemblyTable");
                throw;
            }
        }

        /// <summary>
        /// This function will add an assembly definition of the DataSource to the HashTable
        /// </summary>
        /// <param name="dataSourceName">Name of the data source.</param>
        /// <param name="dataSourceItem">DataSourceAssemblyItem Object</param>
        internal void Add(string dataSourceName, DataSourceAssemblyItem dataSourceItem)
        {
            // The first entry for a name wins; later duplicates, from the file or from a reload,
            // are ignored without error.
            if (dataSourceAssemblyTable[dataSourceName] == null)
            {
                dataSourceAssemblyTable.Add(dataSourceName, dataSourceItem);
            }
        }

        /// <summary>
        /// This function will retrieve the assembly definition of the DataSource from the HashTable
        /// </summary>
        /// <param name="dataSourceName">Name of the data source.</param>
        /// <returns></returns>
        internal DataSourceAssemblyItem this[string dataSourceName]
        {
            get
            {
                // Returns null for a name not in the table.
                return (DataSourceAssemblyItem)dataSourceAssemblyTable[dataSourceName];
            }
        }
    }
}
