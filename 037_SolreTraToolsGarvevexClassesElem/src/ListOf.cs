/*
 * Holds a list of values directly, without the ListElement wrapper that List uses. It parses each
 * child node into an IValue and serializes the values back in order.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName(name: "listof")]
    public class ListOf: ClassDataElement, IListValue, IValue
    {
        public List<IValue> Values { get; private set; }

        public ListOf(out Helpers.Future<ClassDataElement> parentFuture, IEnumerable<IValue> values): base(out parentFuture)
        {
            Values = new List<IValue>(values);
        }

        public ListOf(ClassDataElement parent, DomNode node): base(parent, node)
        {
            var values = new List<IValue>();
            foreach (var e in node.Content)
            {
                // One child that is not an IValue aborts the whole parse, so no partial list is
                // kept.
                if (ClassDataElementFactory.Create(this, e) is IValue v) values.Add(v);
                else throw new System.Exception("All elements within ListOf must implement IValue.");
            }
            Values = values;
        }

        public override DomNode ToNode()
        {
            // Each value must also be a ClassDataElement for this cast to succeed.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Values.Select(v => ((ClassDataElement) v).ToNode()));
        }
    }
}
