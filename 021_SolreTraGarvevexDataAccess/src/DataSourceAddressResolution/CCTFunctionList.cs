using System;
using System.Xml;
using System.Collections;
using System.Collections.Specialized;
using System.Diagnostics;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
	/// <summary>
	/// This is a collection of CCTFunctionItems in a hash table.
	/// </summary>
	internal class CCTFunctionList
	{
		/// <summary>
		/// Per instance, unlike the static table in DataSourceAssemblyList, so each list reads
		/// Function.xml once.
		/// </summary>
		private readonly Hashtable functionTable = new Hashtable();

		/// <summary>
		/// This function collection loads up the hast table of CCTFunctionItems
		/// </summary>
		internal CCTFunctionList()
		{
			loadFunctionTable();
		}

		private void loadFunctionTable()
		{
			// Get the path to the Function xml file.
			string functionFile = CCTConfiguration.FunctionFile;
			try
			{
				// load Function.xml file.
				XmlDocument functionFileDocument = new XmlDocument();
				functionFileDocument.Load(functionFile);

				// Extract the FuncitonItem LIST
				XmlNodeList functionNodeList = functionFileDocument.DocumentElement.GetElementsByTagName("FunctionItem");

				foreach (XmlNode functionNode in functionNodeList)
				{
					CCTFunctionItem functionItem = new CCTFunctionItem();
					functionItem.FunctionName = Convert.ToString(functionNode["FunctionName"].InnerText);
					// Enum.Parse is case-sensitive and throws for a name not in CCTFunctionId. It
					// also accepts a number, so "21" maps to Login. Any throw ends the whole load.
					functionItem.FunctionId = (ushort)Enum.Parse(typeof(FunctionSpecification.CCTFunctionId), functionItem.FunctionName);

					// Create a array list of DataSource and update the table with DataSource enum list ordered as same as DataSource list section in the xml
					// example : 
					// <FunctionItem>
                    //              <FunctionName>ReadAttributes</FunctionName>
                    //              <DataSourceList>
                    //                  <DataSource mode="Offline">FdbRequest</DataSource>
                    //                  <DataSource mode="Online">MceRequest</DataSource>
                    //              </DataSourceList>
                    // </FunctionItem>
					//   will produce 
					// functionItem.FunctionId = CCTFunctionId.ReadAttributes
					// functionItem.DataSource = Arraylist {0->DataSource.FdbRequest,1->DataSource.MceRequest}
					ArrayList dataSources = new ArrayList();
					ListDictionary dataSourceTable = new ListDictionary();

					// Every child node is read as a DataSource element with text and a mode
					// attribute; a missing mode attribute throws.
					XmlNodeList dataSourceNodeList = functionNode["DataSourceList"].ChildNodes;
					foreach (XmlNode dataSourceNode in dataSourceNodeList)
					{
						string dataSourceName = Convert.ToString(dataSourceNode.FirstChild.InnerText);
						XmlAttributeCollection attributes = dataSourceNode.Attributes;
						var modeName = attributes.GetNamedItem("mode").FirstChild.InnerText;

						var dataSourceEnum = (DataSource)Enum.Parse(typeof(DataSource), dataSourceName);
						var modeEnum = (RequestType)Enum.Parse(typeof(RequestType), modeName);

						dataSources.Add(dataSourceEnum);
						// ListDictionary.Add throws on a duplicate key, so two entries for the
						// same mode in one function fail the load.
						dataSourceTable.Add(modeEnum, dataSourceEnum);
					}

					functionItem.DataSource = new DataSource[dataSources.Count];
					Array.Copy(dataSources.ToArray(), dataSources.ToArray().GetLowerBound(0), functionItem.DataSource, functionItem.DataSource.GetLowerBound(0), dataSources.Count);

					functionItem.DataSourceMap = dataSourceTable;

					Add(functionItem);
				}
			}
			catch (Exception e)
			{
				Trace.WriteLine(TraceLevel.Error, e, "FunctionList", "loadFunctionTable");
				throw;
			}
		}

		/// <summary>
		/// This function adds a CCTFunctionItem to the hashtable.
		/// </summary>
		/// <param name="function">CCTFunctionItem to be added</param>
		internal void Add(CCTFunctionItem function)
		{
			// The first item for an id wins; a repeated FunctionItem is ignored without error.
			if (functionTable[function.FunctionId] == null)
			{
				functionTable.Add(function.FunctionId, function);
			}
		}

		/// <summary>
		/// When passed a FunctionId it retrieves the CCTFunctionItem corresponding to the functionId.
		/// </summary>
		/// <param name="functionId">ushort Unique Function Id</param>
		/// <returns>CCTFunctionItem</returns>
		internal CCTFunctionItem this[ushort functionId]
		{
			get
			{
				// Returns null for an id not in the catalog.
				return (CCTFunctionItem)functionTable[functionId];
			}
		}
	}
}
