/*
 * Named list of enumeration entries in a Definitions block, each pairing a ushort value with
 * display text; the entries keep their order and are exposed read-only through Entries.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("EnumerationSet")]
    class EnumerationSetElement : DefinitionElement
    {
        [AttributeName("id")]
        public string Id { get; private set; }

        [ChildElement]
        private List<EnumerationSetEntryElement> entries = new List<EnumerationSetEntryElement>();

        public IEnumerable<EnumerationSetEntryElement> Entries
        {
            get
            {
                // Yielded one at a time so callers cannot reach the underlying list.
                foreach (var entry in entries)
                {
                    yield return entry;
                }
            }
        }

        public EnumerationSetElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
