/*
 * Represents a string value element. The building constructor hands its value to the base as text
 * content, and ToNode writes that content with attributes filtered through the same Subset call on
 * DomConstants.Nil and KeepExtrasInOrder.
 */
using System;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements {
	[ElementName("string")]
	public class String : ClassDataElementWithContent, IValue {
		public String(out Future<ClassDataElement> parentFuture, string value) : base(out parentFuture, value) { }

		public String(ClassDataElement parent, DomNode node) : base(parent, node) { }

		public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName,
			Attributes.Subset(SubsetKeyOrder.KeepExtrasInOrder, DomConstants.Nil), Content);
	}
}
