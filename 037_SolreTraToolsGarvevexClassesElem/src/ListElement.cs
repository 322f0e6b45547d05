/*
 * Wraps a single IValue inside a listElement node, so a list can hold any value type and serialize
 * it back.
 */
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName(name: "listElement")]
    public class ListElement: ClassDataElement
    {
        public IValue Value { get; private set; }

        public ListElement(ClassDataElement parent, DomNode node): base(parent, node)
        {
            // Only the first child node is parsed, and later children are ignored; a child that
            // does not produce an IValue aborts construction.
            if (ClassDataElementFactory.Create(this, node.Content.FirstOrDefault()) is IValue v) Value = v;
            else throw new System.Exception("listElement tags must only contain IValue types.");
        }

        public ListElement(out Helpers.Future<ClassDataElement> parentFuture, IValue value): base(out parentFuture)
        {
            Value = value;
        }

        public override DomNode ToNode()
        {
            // Value must also be a ClassDataElement, or this cast throws.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, new [] { ((ClassDataElement) Value).ToNode() });
        }
    }
}
