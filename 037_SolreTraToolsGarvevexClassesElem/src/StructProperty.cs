/*
 * A structProp element that holds an ordered list of StructElementProperty members. When parsed
 * from XML, every child node goes through the factory as a StructElementProperty. When built in
 * code, the supplied members are copied into a new list. ToNode writes the members back in the
 * same order.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  [ElementName("structProp", false)]
  public class StructProperty : ClassDataElement, IProperty
  {
    public List<StructElementProperty> Elements { get; private set; }

    public StructProperty(out Future<ClassDataElement> parentFuture, IEnumerable<StructElementProperty> elements)
      : base(out parentFuture)
    {
      // The sequence is copied, so later changes to the caller's collection do not affect
      // Elements.
      Elements = new List<StructElementProperty>(elements);
    }

    public StructProperty(ClassDataElement parent, DomNode node)
      : base(parent, node)
    {
      // Every child node is handed to the factory; which children it keeps or drops is decided
      // there.
      Elements = new List<StructElementProperty>(
        ClassDataElementFactory.Create<StructElementProperty>(this, node.Content));
    }

    public override DomNode ToNode()
    {
      // Each member serializes itself, and the results become this node's children.
      return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes,
        Elements.Select(e => e.ToNode()));
    }
  }
}
