/*
 * Models a stringProp property element that carries attributes but no text content; its size
 * attribute is exposed as an optional integer through AttributePropertyHandler. ToNode therefore
 * builds the node from the element name and every stored attribute.
 */
using System.Diagnostics.CodeAnalysis;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements {
	[ElementName("stringProp")]
	public class StringProperty : ClassDataElement, IProperty {
		private static class FieldNames {
			public const string Size = "size";
		}

		public int? Size {
			[return: MaybeNull]
			get => AttributePropertyHandler<int>.Get(FieldNames.Size, this);
			set => AttributePropertyHandler<int>.Set(FieldNames.Size, this, value);
		}

		public StringProperty(out Future<ClassDataElement> parentFuture, int? size) : base(out parentFuture) {
			Size = size;
		}
		public StringProperty(ClassDataElement parent, DomNode node) : base(parent, node) { }

		public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes);
	}
}
