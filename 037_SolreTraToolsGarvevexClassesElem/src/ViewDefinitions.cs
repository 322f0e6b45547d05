/*
 * A viewDefns container that holds a list of ViewDefinition elements. When parsed from XML, each
 * child node is built separately, and any null result is dropped. When built in code, the given
 * views are copied. ToNode writes every view back as a child node.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  [ElementName("viewDefns", false)]
  public class ViewDefinitions : ClassDataElement
  {
    public List<ViewDefinition> Views { get; private set; }

    public ViewDefinitions(out Future<ClassDataElement> parentFuture, IEnumerable<ViewDefinition> views)
      : base(out parentFuture)
    {
      // The views are copied into a new list, so the caller's sequence is not shared.
      Views = new List<ViewDefinition>(views);
    }

    public ViewDefinitions(ClassDataElement parent, DomNode node)
      : base(parent, node)
    {
      var views = new List<ViewDefinition>();

      // Children are built one at a time so each result can be checked on its own, rather than
      // taking the factory's list as it comes.
      foreach (var child in node.Content)
      {
        var view = ClassDataElementFactory.Create<ViewDefinition>(this, child);

        // A child that yields no ViewDefinition is skipped, so Views never holds null entries from
        // parsing.
        if (view != null)
        {
          views.Add(view);
        }
      }

      Views = views;
    }

    public override DomNode ToNode()
    {
      // With no views, this produces a viewDefns node that has attributes only.
      return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Views.Select(v => v.ToNode()));
    }
  }
}
