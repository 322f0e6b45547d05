namespace SolreTra.Tools.Garvevex.Useful.Xml
{
	/// 
	/// 	The class <see cref="XmlConstants">XmlConstants</see> contains constants
	/// 	used for Xml namespaces.
	/// 
	public static class XmlConstants
	{
		#region Properties

		/// 
		/// 	The Xml URI for the JALBERIO Namespace.
		/// 
		public static readonly string JalberioNamespaceUri =
			"http://solretra.com/GarvevexIII/2002/3/Core";

		/// 
		/// 	The Xml URI for the Xsi Namespace.
		/// 
		public static readonly string XsiNamespaceUri =
			"http://www.w3.org/2001/XMLSchema-instance";

		#endregion
	}
}
