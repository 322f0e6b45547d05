namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
	/// <summary>
	/// Main interface to all of the information available that is not sourced from
	/// an actual data source.
	/// </summary>
	internal class DataAccessDirectoryService
	{
		#region static data
		private static readonly CCTFunctionList functionList;
		private static readonly DataSourceAssemblyList dataSourceAssemblyList;
		#endregion

		// static constructor
		static DataAccessDirectoryService()
		{
			functionList = new CCTFunctionList();
			dataSourceAssemblyList = new DataSourceAssemblyList();
		}

		// constructor(s)
		public DataAccessDirectoryService()
		{
		}

		internal static CCTFunctionItem GetFunctionDetails(ushort functionId)
		{
			return functionList[functionId];
		}

		internal static DataSourceAssemblyItem GetDataSourceAssemblyItem(string dataSourceName)
		{
			return dataSourceAssemblyList[dataSourceName];
		}

	}
}
