/*
 * Wraps a single value element inside a structElement XML node. One constructor builds it in code,
 * with the parent supplied later through the Future returned in parentFuture. The other parses it
 * from a DomNode. ToNode writes the value back as the only child.
 */
using System;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  [ElementName("structElement", false)]
  public class StructElement : ClassDataElement
  {
    public IValue Value { get; private set; }

    public StructElement(out Future<ClassDataElement> parentFuture, IValue value)
      : base(out parentFuture)
    {
      Value = value;
    }

    public StructElement(ClassDataElement parent, DomNode node)
      : base(parent, node)
    {
      // Only the first child node is read; any further children are ignored.
      var child = ClassDataElementFactory.Create(this, node.Content.FirstOrDefault());

      if (child is IValue)
      {
        Value = (IValue)child;
      }
      else
      {
        // A child that the factory builds as something other than an IValue makes the whole parse
        // fail here.
        throw new Exception("structElement tags must only contain IValue types.");
      }
    }

    public override DomNode ToNode()
    {
      // Value is cast back to ClassDataElement to serialize it, so a value built in code must also
      // be an element.
      return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes,
        new[] { ((ClassDataElement)Value).ToNode() });
    }
  }
}
