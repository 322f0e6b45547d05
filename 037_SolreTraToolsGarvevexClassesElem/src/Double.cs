using System;
using JToMet = SolreTra.Tools.Garvevex;
using JToMetClasses = SolreTra.Tools.Garvevex.Classes;
using DomNode = SolreTra.Tools.Useful.DataStructures.DomNode;
using Future = SolreTra.Tools.Garvevex.Classes.Helpers.Future<SolreTra.Tools.Garvevex.Classes.Elements.ClassDataElement>;
using SolreTra.Tools.Garvevex.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
	/// <summary>
	/// Webports Double data element class
	/// </summary>
	[ElementName( "double", false )]
	public class Double : ClassDataElementWithContent, IValue
	{
		/// <summary>
		/// Create a Double instance based on an exisiting instance
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		public Double( ClassDataElement parent, DomNode node ) : base( parent, node )
		{
		}

		/// <summary>
		/// Create a Double instance with no attributes
		/// </summary>
		/// <param name="parentFuture"></param>
		/// <param name="content"></param>
		public Double( out Future parentFuture, string content ) : base( out parentFuture, content )
		{
		}

		/// <summary>
		/// Convert the Double instance to a DomNode instance
		/// </summary>
		/// <returns></returns>
		public override DomNode ToNode()
		{
			// Same shape as Date. Every entry of Attributes is written as held, with no Subset
			// step, and the text content follows under the namespaced element name. The text is
			// written as stored, with no numeric parsing.
			return new DomNode( DomConstants.JalberioNamespace + ElementName, Attributes, Content );
		}
	}
}
