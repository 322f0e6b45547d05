/*
 * Holds the attribute map of a class data element and adds no members of its own. It starts empty
 * for elements built in code, or is filled from a parsed DomNode's attribute pairs.
 */
namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Useful.DataStructures;
    using System.Collections.Generic;
    using System.Linq;

    public class ClassDataElementAttributesCollection : DomNodeAttributesCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ClassDataElementAttributesCollection"/> class.
        /// </summary>
        public ClassDataElementAttributesCollection() : base(Enumerable.Empty<KeyValuePair<DomName, string>>())
        {
        }

        public ClassDataElementAttributesCollection(IEnumerable<KeyValuePair<DomName, string>> values) : base(values)
        {
        }
    }
}
