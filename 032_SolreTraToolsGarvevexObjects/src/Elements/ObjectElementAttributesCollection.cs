/*
 * Gives element attributes their own collection type on top of the DOM attribute collection, with
 * a constructor that starts empty and one that takes key and value pairs.
 */
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   public class ObjectElementAttributesCollection : DomNodeAttributesCollection
   {
      public ObjectElementAttributesCollection() : base(Enumerable.Empty<KeyValuePair<DomName, string>>())
      {
      }

      public ObjectElementAttributesCollection(IEnumerable<KeyValuePair<DomName, string>> values) : base(values)
      {
      }
   }
}
