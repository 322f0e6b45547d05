/*
 * Models a precision element with text content and two optional integer attributes, value and
 * propId, both read and written through AttributePropertyHandler. propId is exposed as an
 * AttributeSet by casting the stored integer in each direction. The building constructor assigns
 * both properties after the base constructor stores the content.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements {
	[ElementName("precision")]
	public class Precision : ClassDataElementWithContent {
		private static class FieldNames {
			public const string Value = "value";

			public const string Attribute = "propId";
		}

		public int? Value {
			[return: MaybeNull]
			get => AttributePropertyHandler<int>.Get(FieldNames.Value, this);
			set => AttributePropertyHandler<int>.Set(FieldNames.Value, this, value);
		}

		/// <summary>
		/// The getter casts only when an integer is present, so a missing attribute stays null
		/// instead of becoming a default AttributeSet.
		/// </summary>
		public AttributeSet? PropertyId {
			[return: MaybeNull]
			get => AttributePropertyHandler<int>.Get(FieldNames.Attribute, this)
				?.To(x => (AttributeSet)x);
			set => AttributePropertyHandler<int>.Set(FieldNames.Attribute, this, value is null ? null : (int?)value);
		}

		public Precision(out Future<ClassDataElement> parentFuture, int? value, AttributeSet? propId, string content)
			: base(out parentFuture, content) {
			Value = value;
			PropertyId = propId;
		}

		public Precision(ClassDataElement parent, DomNode node) : base(parent, node) { }

		public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Content);
	}
}
