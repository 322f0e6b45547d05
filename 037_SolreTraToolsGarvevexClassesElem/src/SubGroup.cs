/*
 * A subgroup element with name and id attributes and an ordered list of Property children. Parsing
 * builds the list from every child node. The code constructor sets only the id and starts with an
 * empty list, so callers add properties afterwards. ToNode serializes the attributes plus each
 * property in list order.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  [ElementName("subgroup", false)]
  public class SubGroup : ClassDataElement
  {
    public List<Property> Properties { get; private set; }

    public string Name
    {
      get { return StringAttributeHandler.Get("name", this); }
      set { StringAttributeHandler.Set("name", this, value); }
    }

    /// <summary>
    /// Stored as the "id" attribute; a null value means the attribute is unset.
    /// </summary>
    public int? Id
    {
      get { return AttributePropertyHandler<int>.Get("id", this); }
      set { AttributePropertyHandler<int>.Set("id", this, value); }
    }

    public SubGroup(ClassDataElement parent, DomNode node)
      : base(parent, node)
    {
      // All child nodes are passed to the factory as Property requests.
      Properties = new List<Property>(ClassDataElementFactory.Create<Property>(this, node.Content));
    }

    public SubGroup(out Future<ClassDataElement> parentFuture, int? id)
      : base(out parentFuture)
    {
      // Id goes through the attribute handler, which works on this element's Attributes prepared
      // by the base constructor.
      Id = id;
      Properties = new List<Property>();
    }

    public override DomNode ToNode()
    {
      // An empty Properties list produces a subgroup node with attributes but no children.
      return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Properties.Select(p => p.ToNode()));
    }
  }
}
