using System;
using Useful = SolreTra.Tools.Useful;
using JToMet = SolreTra.Tools.Garvevex;
using JToMetClasses = SolreTra.Tools.Garvevex.Classes;
using JToMetConstants = SolreTra.Tools.Garvevex.Constants;
using DomNode = SolreTra.Tools.Useful.DataStructures.DomNode;
using Future = SolreTra.Tools.Garvevex.Classes.Helpers.Future<SolreTra.Tools.Garvevex.Classes.Elements.ClassDataElement>;
using SolreTra.Tools.Garvevex.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
	/// <summary>
	/// Webports enumProp data element class
	/// </summary>
	[ElementName( "enumProp", false )]
	public class EnumerationProperty : ClassDataElement, IProperty
	{
		/// <summary>
		/// Gets or sets the sized attribute
		/// </summary>
		public Int32? Size
		{
			// Size is kept as a plain integer with no conversion. The other three properties cast
			// the same Int32 storage to an enum type.
			get => AttributePropertyHandler<Int32>.Get( "size", this );
			set => AttributePropertyHandler<Int32>.Set( "size", this, value );
		}

		/// <summary>
		/// Gets or sets the set attribute
		/// </summary>
		public JToMetConstants.EnumSet? Set
		{
			// This is the same "set" key and EnumSet cast that Enum uses, so both elements store
			// the set with the same integer encoding.
			get => ( JToMetConstants.EnumSet? )AttributePropertyHandler<Int32>.Get( "set", this );
			set => AttributePropertyHandler<Int32>.Set( "set", this, ( Int32? )value );
		}

		/// <summary>
		/// Gets the sizePropId
		/// </summary>
		public JToMetConstants.AttributeSet? SizePropertyId
		{
			// Both id properties have setters that write through the same handler as the others,
			// despite the getter-only summaries. Unknown integers cast without error, and an
			// absent attribute gives null.
			get => ( JToMetConstants.AttributeSet? )AttributePropertyHandler<Int32>.Get( "sizePropId", this );
			set => AttributePropertyHandler<Int32>.Set( "sizePropId", this, ( Int32? )value );
		}

		/// <summary>
		/// Gets the setPropId
		/// </summary>
		public JToMetConstants.AttributeSet? SetPropertyId
		{
			get => ( JToMetConstants.AttributeSet? )AttributePropertyHandler<Int32>.Get( "setPropId", this );
			set => AttributePropertyHandler<Int32>.Set( "setPropId", this, ( Int32? )value );
		}

		/// <summary>
		/// Create a enumProperty instance based on an exisiting instance
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		public EnumerationProperty( ClassDataElement parent, DomNode node ) : base( parent, node )
		{
		}

		/// <summary>
		/// Create an enumProperty instance with no attributes
		/// </summary>
		/// <param name="parentFuture"></param>
		public EnumerationProperty( out Future parentFuture ) : base( out parentFuture )
		{
		}

		/// <summary>
		/// Convert the enumProperty instance to a DomNode instance
		/// </summary>
		/// <returns></returns>
		public override DomNode ToNode()
		{
			// A property descriptor has no text content, so only the namespaced name and the
			// attributes are written. The attributes are written as held, with no Subset step.
			return new DomNode( DomConstants.JalberioNamespace + ElementName, Attributes );
		}
	}
}
