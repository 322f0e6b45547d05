/*
 * The contract for property elements: each exposes the ClassDataElement it belongs to.
 * UniqueProperty accepts any parsed child implementing it as its Property.
 */
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Classes.Helpers;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  public interface IProperty 
  {
    ClassDataElement Parent { get; }
  }
}
