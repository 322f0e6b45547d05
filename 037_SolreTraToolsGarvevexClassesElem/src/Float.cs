using System;
using JToMet = SolreTra.Tools.Garvevex;
using JToMetClasses = SolreTra.Tools.Garvevex.Classes;
using DomNode = SolreTra.Tools.Useful.DataStructures.DomNode;
using Future = SolreTra.Tools.Garvevex.Classes.Helpers.Future<SolreTra.Tools.Garvevex.Classes.Elements.ClassDataElement>;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Garvevex.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
	/// <summary>
	/// Webports float data element class
	/// </summary>
	[ElementName( "float", false )]
	public class Float : ClassDataElementWithContent, IValue
	{
		/// <summary>
		/// Create a float instance based on an exisiting instance
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		public Float( ClassDataElement parent, DomNode node ) : base( parent, node )
		{
		}

		/// <summary>
		/// Create a float instance with no attributes
		/// </summary>
		/// <param name="parentFuture"></param>
		/// <param name="content"></param>
		public Float( out Future parentFuture, string content ) : base( out parentFuture, content )
		{
		}

		/// <summary>
		/// Convert the float instance to a DomNode instance
		/// </summary>
		/// <returns></returns>
		public override DomNode ToNode()
		{
			// This matches Enum: the attributes pass through Subset with the default
			// SubsetKeyOrder and DomConstants.Nil before writing, and the text content follows
			// unparsed. Date and Double skip the Subset step.
			return new DomNode( DomConstants.JalberioNamespace + ElementName, Attributes.Subset( default( SubsetKeyOrder ), DomConstants.Nil ), Content );
		}
	}
}
