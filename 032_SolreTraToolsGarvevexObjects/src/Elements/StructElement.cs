/*
 * Wraps one value inside a struct. Parsing builds the node's first child with the factory and
 * keeps it only if it implements IValue. ToNode writes that value back, or emits an empty element
 * when Value is null. A wrapper made with the two-argument constructor has no value until one is
 * set.
 */
using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    [ElementName("structElement")]
    public class StructElement : ObjectElement, IValueParent
    {
        public IValue Value { get; set; }

        public StructElement(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) 
         => Value = State.ObjectFactory.Create<ObjectElement>(this, node.Content.FirstOrDefault(), state) as IValue;

        public StructElement(ObjectElement parent, Global.State state) : base(parent, state) { }

        public ObjectElement AsObjectElement() => this;

        public override DomNode ToNode() => Value == null ? new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace 
            + ElementName, Attributes) : new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace + ElementName,
            Attributes, new List<DomNode>() { ((ObjectElement)Value).ToNode() });
    }
}
