/*
 * Represents a short value element. ToNode emits its text content under the Jalberio namespace
 * prefix and passes its attributes through Subset, keyed on DomConstants.Nil with
 * KeepExtrasInOrder ordering.
 */
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements {
	[ElementName("short")]
	public class Short : ClassDataElementWithContent, IValue {
		public Short(out Future<ClassDataElement> parentFuture, string content) : base(out parentFuture, content) { }

		public Short(ClassDataElement parent, DomNode node) : base(parent, node) { }

		public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName,
			Attributes.Subset(SubsetKeyOrder.KeepExtrasInOrder, DomConstants.Nil), Content);
	}
}
