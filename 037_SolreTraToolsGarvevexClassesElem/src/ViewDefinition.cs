/*
 * A viewDefn element that groups a view's Group children and stores five attributes: name, id,
 * default, active and type. The attribute-backed members read and write the element's attributes
 * on each access through string, integer and boolean handlers; null leaves an attribute unset.
 * Parsing builds Groups from every child node through the factory. The code constructor copies the
 * supplied groups. ToNode writes the attributes and the groups back in list order.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  [ElementName("viewDefn", false)]
  public class ViewDefinition : ClassDataElement
  {
    public List<Group> Groups { get; private set; }

    public string Name
    {
      get { return StringAttributeHandler.Get("name", this); }
      set { StringAttributeHandler.Set("name", this, value); }
    }

    public int? Id
    {
      get { return AttributePropertyHandler<int>.Get("id", this); }
      set { AttributePropertyHandler<int>.Set("id", this, value); }
    }

    /// <summary>
    /// Read through the boolean handler; null means the default attribute is unset.
    /// </summary>
    public bool? Default
    {
      get { return BooleanAttributeHandler.Get("default", this); }
      set { BooleanAttributeHandler.Set("default", this, value); }
    }

    /// <summary>
    /// Read through the same boolean handler as Default, from the active attribute.
    /// </summary>
    public bool? Active
    {
      get { return BooleanAttributeHandler.Get("active", this); }
      set { BooleanAttributeHandler.Set("active", this, value); }
    }

    /// <summary>
    /// Unlike the string Type on StructElementProperty, this type attribute is read and written as
    /// an int.
    /// </summary>
    public int? Type
    {
      get { return AttributePropertyHandler<int>.Get("type", this); }
      set { AttributePropertyHandler<int>.Set("type", this, value); }
    }

    /// <summary>
    /// The groups are copied into a fresh list, so the caller's collection is not shared.
    /// </summary>
    public ViewDefinition(out Future<ClassDataElement> parentFuture, IEnumerable<Group> groups)
      : base(out parentFuture)
    {
      Groups = new List<Group>(groups);
    }

    public ViewDefinition(ClassDataElement parent, DomNode node)
      : base(parent, node)
    {
      // Every child node is requested as a Group from the factory.
      Groups = new List<Group>(ClassDataElementFactory.Create<Group>(this, node.Content));
    }

    public override DomNode ToNode()
    {
      // Each group serializes itself in order as a child of this viewDefn node.
      return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Groups.Select(g => g.ToNode()));
    }
  }
}
