/*
 * One named and typed member of a struct property. Name, Id and Type live in the element's XML
 * attributes and are read and written through the attribute handlers on every access, rather than
 * being held in fields. The element can optionally wrap one UniqueProperty child, which is parsed
 * from the first child node and written back by ToNode.
 */
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  [ElementName("structElementProp", false)]
  public class StructElementProperty : ClassDataElement
  {
    public UniqueProperty UniqueProperty { get; private set; }

    public string Name
    {
      get { return StringAttributeHandler.Get("name", this); }
      set { StringAttributeHandler.Set("name", this, value); }
    }

    /// <summary>
    /// The attribute is stored as an int and cast through ushort to the enum, so id="3" reads back
    /// as the StructElementSet value 3.
    /// </summary>
    public StructElementSet? Id
    {
      get
      {
        var val = AttributePropertyHandler<int>.Get("id", this);
        return val == null ? null : (StructElementSet?)(ushort)val;
      }
      // A null value is passed on to the handler as a null int; otherwise the enum's numeric value
      // is stored.
      set { AttributePropertyHandler<int>.Set("id", this, value == null ? null : (int?)value); }
    }

    public string Type
    {
      get { return StringAttributeHandler.Get("type", this); }
      set { StringAttributeHandler.Set("type", this, value); }
    }

    public StructElementProperty(out Future<ClassDataElement> parentFuture, UniqueProperty uniqueProp)
      : base(out parentFuture)
    {
      UniqueProperty = uniqueProp;
    }

    public StructElementProperty(ClassDataElement parent, DomNode node)
      : base(parent, node)
    {
      // Only the first child is parsed, and it is requested specifically as a UniqueProperty.
      UniqueProperty = ClassDataElementFactory.Create<UniqueProperty>(this, node.Content.FirstOrDefault());
    }

    public override DomNode ToNode()
    {
      // When there is no UniqueProperty, the node is written with attributes only and no children.
      return UniqueProperty == null ? new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes) :
      new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes,
        new[] { UniqueProperty.ToNode() });
    }
  }
}
