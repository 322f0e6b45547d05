using Useful = SolreTra.Tools.Useful;
using JToMetConstants = SolreTra.Tools.Garvevex.Constants;
using DomNode = SolreTra.Tools.Useful.DataStructures.DomNode;
using Future = SolreTra.Tools.Garvevex.Classes.Helpers.Future<SolreTra.Tools.Garvevex.Classes.Elements.ClassDataElement>;
using SolreTra.Tools.Garvevex.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
	/// <summary>
	/// Webports dateProp data element class
	/// </summary>
	[ElementName( "dateProp", false )]
	public class DateProperty : ClassDataElement, IProperty
	{
		/// <summary>
		/// Gets or sets if the day of week is displayed
		/// </summary>
		public bool? DisplayDayWeek
		{
			// Each string literal is the XML attribute key that is read and written. Renaming the
			// C# property leaves the document unchanged, but editing the literal makes the
			// property touch a different attribute.
			get => BooleanAttributeHandler.Get( "displayDayWeek", this );
			// The value goes to the handler unchanged, null included. The nullable type keeps "no
			// value" distinct from false for every flag in this class.
			set => BooleanAttributeHandler.Set( "displayDayWeek", this, value );
		}

		/// <summary>
		/// Gets or sets if year accepts blank
		/// </summary>
		public bool? AllowNoYear
		{
			// Each display flag and each allow-blank flag is its own attribute. Nothing here ties
			// one to another, so setting one never changes the others.
			get => BooleanAttributeHandler.Get( "allowNoYear", this );
			set => BooleanAttributeHandler.Set( "allowNoYear", this, value );
		}

		/// <summary>
		/// Gets or sets the if the month accepts blank
		/// </summary>
		public bool? AllowNoMonth
		{
			get => BooleanAttributeHandler.Get( "allowNoMonth", this );
			set => BooleanAttributeHandler.Set( "allowNoMonth", this, value );
		}

		/// <summary>
		/// Gets or sets if the day/month accepts blank
		/// </summary>
		public bool? AllowNoDayMonth
		{
			get => BooleanAttributeHandler.Get( "allowNoDayMonth", this );
			set => BooleanAttributeHandler.Set( "allowNoDayMonth", this, value );
		}

		/// <summary>
		/// Gets or sets if the year is displayed
		/// </summary>
		public bool? DisplayYear
		{
			get => BooleanAttributeHandler.Get( "displayYear", this );
			set => BooleanAttributeHandler.Set( "displayYear", this, value );
		}

		/// <summary>
		/// Gets or sets if the month is displayed
		/// </summary>
		public bool? DisplayMonth
		{
			get => BooleanAttributeHandler.Get( "displayMonth", this );
			set => BooleanAttributeHandler.Set( "displayMonth", this, value );
		}

		/// <summary>
		/// Gets or sets if the day/month is displayed
		/// </summary>
		public bool? DisplayDayMonth
		{
			get => BooleanAttributeHandler.Get( "displayDayMonth", this );
			set => BooleanAttributeHandler.Set( "displayDayMonth", this, value );
		}

		/// <summary>
		/// Gets or sets if the day/week accepts blank
		/// </summary>
		public bool? AllowNoDayWeek
		{
			get => BooleanAttributeHandler.Get( "allowNoDayWeek", this );
			set => BooleanAttributeHandler.Set( "allowNoDayWeek", this, value );
		}

		/// <summary>
		/// Create a dateProperty instance based on an exisiting instance
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		public DateProperty( ClassDataElement parent, DomNode node ) : base( parent, node )
		{
		}

		/// <summary>
		/// Create a dateProperty instance with no attributes
		/// </summary>
		/// <param name="parentFuture"></param>
		public DateProperty( out Future parentFuture ) : base( out parentFuture )
		{
		}

		/// <summary>
		/// Convert the dateProperty instance to a DomNode instance
		/// </summary>
		/// <returns></returns>
		public override DomNode ToNode()
		{
			// A property descriptor has no text content, so only the namespaced name and the
			// attributes are written. The attributes do not pass through Subset, unlike Enum and
			// Float.
			return new DomNode( DomConstants.JalberioNamespace + ElementName, Attributes );
		}
	}
}
