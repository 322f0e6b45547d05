using System;
using JToMet = SolreTra.Tools.Garvevex;
using JToMetClasses = SolreTra.Tools.Garvevex.Classes;
using Constants = SolreTra.Tools.Garvevex.Constants;
using JToMetConstants = SolreTra.Tools.Garvevex.Constants;
using DomNode = SolreTra.Tools.Useful.DataStructures.DomNode;
using Future = SolreTra.Tools.Garvevex.Classes.Helpers.Future<SolreTra.Tools.Garvevex.Classes.Elements.ClassDataElement>;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Garvevex.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
	/// <summary>
	/// Webports enum data element class
	/// </summary>
	[ElementName( "enum", false )]
	public class Enum : ClassDataElementWithContent, IValue
	{
		/// <summary>
		/// Gets or sets the set attribute
		/// </summary>
		public Constants.EnumSet? Set
		{
			// The integer is cast to EnumSet without a range check, so a value with no named
			// member still reads back; an absent attribute gives null. EnumerationProperty uses
			// the same "set" key and cast.
			get => ( Constants.EnumSet? )AttributePropertyHandler<Int32>.Get( "set", this );
			set => AttributePropertyHandler<Int32>.Set( "set", this, ( Int32? )value );
		}

		/// <summary>
		/// Gets or sets the text attribute
		/// </summary>
		public string Text
		{
			get => StringAttributeHandler.Get( "text", this );
			set => StringAttributeHandler.Set( "text", this, value );
		}

		/// <summary>
		/// Create a enum instance based on an exisiting instance
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		public Enum( ClassDataElement parent, DomNode node ) : base( parent, node )
		{
		}

		/// <summary>
		/// Create a enum instance with no attributes
		/// </summary>
		/// <param name="parentFuture"></param>
		/// <param name="set"></param>
		/// <param name="text"></param>
		/// <param name="content"></param>
		public Enum( out Future parentFuture, Constants.EnumSet? set, string text, string content ) : base( out parentFuture, content )
		{
			// Both arguments may be null and go to the setters unchanged. This happens after the
			// base constructor has already stored the content.
			Set = set;
			Text = text;
		}

		/// <summary>
		/// Convert the enum instance to a DomNode instance
		/// </summary>
		/// <returns></returns>
		public override DomNode ToNode()
		{
			// Unlike Date and Double, the attributes pass through Subset with the default
			// SubsetKeyOrder and DomConstants.Nil before writing. What is written is that result,
			// not Attributes itself.
			return new DomNode( DomConstants.JalberioNamespace + ElementName, Attributes.Subset( default( SubsetKeyOrder ), DomConstants.Nil ), Content );
		}
	}
}
