using Useful = SolreTra.Tools.Useful;
using JToMetConstants = SolreTra.Tools.Garvevex.Constants;
using JToMetClasses = SolreTra.Tools.Garvevex.Classes;
using DomNode = SolreTra.Tools.Useful.DataStructures.DomNode;
using Future = SolreTra.Tools.Garvevex.Classes.Helpers.Future<SolreTra.Tools.Garvevex.Classes.Elements.ClassDataElement>;
using SolreTra.Tools.Garvevex.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
	/// <summary>
	/// Webports date data element class
	/// </summary>
	[ElementName( "date", false )]
	public class Date : ClassDataElementWithContent, IValue
	{
		/// <summary>
		/// Create a date instance based on an exisiting instance
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		public Date( ClassDataElement parent, DomNode node ) : base( parent, node )
		{
		}

		/// <summary>
		/// Create a date instance with no attributes
		/// </summary>
		/// <param name="parentFuture"></param>
		/// <param name="content"></param>
		public Date( out Future parentFuture, string content ) : base( out parentFuture, content )
		{
		}

		/// <summary>
		/// Convert the date instance to a DomNode instance
		/// </summary>
		/// <returns></returns>
		public override DomNode ToNode()
		{
			// Writes every entry of Attributes without going through Subset, unlike Enum and
			// Float, so a Date always writes the same attribute set it holds. The text content
			// goes after the attributes under the namespaced element name.
			return new DomNode( DomConstants.JalberioNamespace + ElementName, Attributes, Content );
		}
	}
}
