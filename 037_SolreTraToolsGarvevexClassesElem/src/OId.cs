using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements {
	[ElementName("oid")]
	public class OId : ClassDataElementWithContent, IValue {
		public OId(out Future<ClassDataElement> parentFuture, string content) : base(out parentFuture, content) { }

		public OId(ClassDataElement parent, DomNode node) : base(parent, node) { }

		/// <summary>
		/// Writes every stored attribute unchanged, together with the text content, under the
		/// Jalberio namespace prefix.
		/// </summary>
		public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Content);
	}
}
