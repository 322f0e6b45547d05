namespace SolreTra.Tools.Garvevex.Useful.Xml
{
	using System.Collections.Generic;
	using SolreTra.Tools.Useful.Collections;
	using SolreTra.Tools.Useful.DataStructures;

	/// 
	/// 	The class <see cref="DomConstants">DomConstants</see> contains .Net constants
	/// 	needed to work with the Xml Dom.
	/// 
	public static class DomConstants
	{
		#region Fields

		/// 
		/// 	The dom namespace for the SolreTra namespace.
		/// 
		public static readonly DomNamespace JalberioNamespace;

		/// 
		/// 	The dom namespace for the XML Schema Instance Namespace.
		/// 
		public static readonly DomNamespace XsiNamespace;

		/// 
		/// 	The dom name for the XSI attribute nil.
		/// 
		public static readonly DomName Nil;

		#endregion

		#region Properties

		/// 
		/// 	There dictionary map prefixes to their namespaces and vice versa.
		/// 
		public static readonly BidirectionalDictionary<string, DomNamespace> NamespacePrefixes;

		#endregion

		#region Constructors

		/// 
		/// 	Initializes the dom namespaces, names and prefixes.
		/// 
		static DomConstants()
		{
			// Order matters: XsiNamespace must be set before Nil is derived from it, since static
			// fields start as null.
			JalberioNamespace = DomNamespace.Get(XmlConstants.JalberioNamespaceUri);
			XsiNamespace = DomNamespace.Get(XmlConstants.XsiNamespaceUri);
			Nil = XsiNamespace + "nil";

			// Passing default comparers leaves key equality to the dictionary's own choice for
			// each side.
			var prefixes = new BidirectionalDictionary<string, DomNamespace>(
				default(IEqualityComparer<string>),
				default(IEqualityComparer<DomNamespace>));
			// Only "xsi" is registered, so the Jalberio namespace has no prefix in this table.
			prefixes.Add("xsi", XsiNamespace);
			NamespacePrefixes = prefixes;
		}

		#endregion
	}
}
