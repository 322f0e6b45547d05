namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
	//Core like value types are expressed through this interface.
	public interface ICoreXmlValue
	{
		/// <summary>
		/// DataType says how DataValue is to be read.
		/// </summary>
		object 			DataValue 			{ get; }
		ParmDataType 	DataType 			{ get; }

	}

}
