/*
 * A uniqueProp element that wraps at most one IProperty and carries an optional numeric category
 * attribute. When parsed from XML, the first child node is built by the factory and kept only if
 * it implements IProperty. The two code constructors differ only in whether Category is written.
 * ToNode emits the wrapped property as the single child when there is one.
 */
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  [ElementName("uniqueProp", false)]
  public class UniqueProperty : ClassDataElement, IUniqueProperty
  {
    public IProperty Property { get; set; }
    /// <summary>
    /// Null means the category attribute is unset; the getter reads it back as an int.
    /// </summary>
    public int? Category
    {
      get { return AttributePropertyHandler<int>.Get("category", this); }
      set { AttributePropertyHandler<int>.Set("category", this, value); }
    }

    public UniqueProperty(out Future<ClassDataElement> parentFuture, IProperty property)
      : base(out parentFuture)
    {
      Property = property;
    }

    /// <summary>
    /// Same as the other code constructor, but it also writes the category attribute.
    /// </summary>
    public UniqueProperty(out Future<ClassDataElement> parentFuture, int category, IProperty property)
      : base(out parentFuture)
    {
      Category = category;
      Property = property;
    }

    public UniqueProperty(ClassDataElement parent, DomNode node)
      : base(parent, node)
    {
      IProperty property = null;

      // Only the first child is examined; the others are ignored.
      var child = ClassDataElementFactory.Create(this, node.Content.FirstOrDefault());
      // A child that is not an IProperty is discarded here rather than rejected, leaving Property
      // null.
      property = child is IProperty ? (child as IProperty) : property;

      Property = property;
    }

    public override DomNode ToNode()
    {
      // Serializing a wrapped property casts it to ClassDataElement, so the property must also be
      // an element.
      return Property == null ?
        new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes) :
        new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes,
        new[] { ((ClassDataElement)Property).ToNode() });
    }
  }
}
