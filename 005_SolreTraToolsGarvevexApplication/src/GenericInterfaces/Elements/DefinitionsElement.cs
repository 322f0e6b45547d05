/*
 * Holds the ordered definitions of an interface, a mix of attribute and enumeration set entries
 * typed through the DefinitionElement base.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Definitions")]
    [ElementParent(typeof(InterfaceElement))]
    class DefinitionsElement : GenericInterfaceElement
    {
        [ChildElement]
        private List<DefinitionElement> definitions = new List<DefinitionElement>();

        public IEnumerable<DefinitionElement> Definitions
        {
            get
            {
                // The iterator reads the private list only when enumerated, so callers see its
                // contents at that moment and have no way to add or remove entries.
                foreach (var definition in definitions)
                {
                    yield return definition;
                }
            }
        }

        public DefinitionsElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
