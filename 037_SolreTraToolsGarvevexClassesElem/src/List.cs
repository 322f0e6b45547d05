/*
 * Models a list element whose children are each wrapped in ListElement. It can be built by parsing
 * a DOM node or from ready elements, and is written back out in the same shape.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName(name: "list")]
    public class List: ClassDataElement, IValue
    {
        public List<ListElement> Elements { get; private set; }

        public List(ClassDataElement parent, DomNode node): base(parent, node)
        {
            // Every child node is handed to the factory as a ListElement, with this list as its
            // parent.
            Elements = new List<ListElement>(ClassDataElementFactory.Create<ListElement>(this, node.Content));
        }

        public List(out Helpers.Future<ClassDataElement> parentFuture, IEnumerable<ListElement> listElements): base(out parentFuture)
        {
            Elements = new List<ListElement>(listElements);
        }

        public override DomNode ToNode()
        {
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Elements.Select(e => e.ToNode()));
        }
    }
}
