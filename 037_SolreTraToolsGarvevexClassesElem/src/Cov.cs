using System;
using Constants = SolreTra.Tools.Garvevex.Constants;
using Useful = SolreTra.Tools.Useful;
using JToMetConstants = SolreTra.Tools.Garvevex.Constants;
using DomNode = SolreTra.Tools.Useful.DataStructures.DomNode;
using Future = SolreTra.Tools.Garvevex.Classes.Helpers.Future<SolreTra.Tools.Garvevex.Classes.Elements.ClassDataElement>;
using SolreTra.Tools.Garvevex.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
	/// <summary>
	/// Webports coviv data element class
	/// </summary>
	[ElementName( "cov", false )]
	public class Cov : ClassDataElementWithContent
	{
		/// <summary>
		/// Gets or sets the propId attribute in dNetwork.trm
		/// </summary>
		public Constants.AttributeSet? PropertyId
		{
			// The stored integer is cast straight to AttributeSet without a range check. An absent
			// attribute reads as null, and a number with no named member still comes back without
			// error.
			get => ( Constants.AttributeSet? )AttributePropertyHandler<Int32>.Get( "propId", this );
			set => AttributePropertyHandler<Int32>.Set( "propId", this, ( Int32? )value );
		}

		/// <summary>
		/// Create a cov instance based on an exisiting instance
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		public Cov( ClassDataElement parent, DomNode node ) : base( parent, node )
		{
		}

		/// <summary>
		/// Create a cov instance with no attributes
		/// </summary>
		/// <param name="parentFuture"></param>
		/// <param name="content"></param>
		public Cov( out Future parentFuture, string content ) : base( out parentFuture, content )
		{
		}

		/// <summary>
		/// Create a cov instance with a property id
		/// </summary>
		/// <param name="parentFuture"></param>
		/// <param name="propId"></param>
		/// <param name="content"></param>
		public Cov( out Future parentFuture, Constants.AttributeSet propId, string content ) : base( out parentFuture, content )
		{
			// This runs after the base constructor has stored the content, so the attribute is
			// added to an element that already holds its text.
			PropertyId = propId;
		}

		/// <summary>
		/// Convert the cov instance to a DomNode instance
		/// </summary>
		/// <returns></returns>
		public override DomNode ToNode()
		{
			// Writes every entry of Attributes and then the text content, under the element name
			// with the Jalberio namespace prefixed.
			return new DomNode( DomConstants.JalberioNamespace + ElementName, Attributes, Content );
		}
	}
}
