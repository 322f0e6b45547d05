/*
 * Models a property element with at most one Data child and an id stored in its "id" attribute.
 * Parsing keeps only the node's first child, and only when the factory maps that child to Data.
 * ToNode emits that child, or an empty element when Data is null.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents a property in garvevex XML.
    /// </summary>
    [ElementName("property")]
    public class Property : ObjectElement
    {
        /// <summary>
        /// This is the single value value of this property
        /// </summary>
        public Data Data { get; set; }

        /// <summary>
        /// The attribute set of this property.
        /// </summary>
        public AttributeSet? Id
        {
            get
            {
                var value = AttributePropertyHandler<int>.Get("id", this);
                // A missing attribute gives null. Otherwise the int is narrowed to UInt16 before
                // the cast to AttributeSet, so in an unchecked context the high bits are dropped,
                // for example 65537 becomes 1.
                return value == null ? null : (AttributeSet?)(UInt16)value;
            }
            set => AttributePropertyHandler<int>.Set("id", this, (int?)value);
        }

        public Property(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) =>
            Data = State.ObjectFactory.Create<Data>(this, node.Content.FirstOrDefault(), state);

        public Property(ObjectElement parent, Global.State state) : base(parent, state) { }

        public override DomNode ToNode() => Data == null ? new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace
            + ElementName, Attributes) : new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace + ElementName,
            Attributes, new List<DomNode>() { Data.ToNode() });
    }
}
