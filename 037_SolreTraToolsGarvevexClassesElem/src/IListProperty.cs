/*
 * An element that is both a property and a list property, exposing a wrapped UniqueProperty and a
 * type string.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  public interface IListProperty : IProperty
  {
    UniqueProperty UniqueProperty { get; }
    string Type { get; }
  }
}
