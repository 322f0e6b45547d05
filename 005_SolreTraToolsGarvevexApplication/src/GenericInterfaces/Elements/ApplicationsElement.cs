/*
 * Models the Applications element of an interface and exposes the Preset children it holds.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Applications")]
    [ElementParent(typeof(InterfaceElement))]
    class ApplicationsElement : GenericInterfaceElement
    {
        /// <summary>
        /// The ChildElement mark sits on this private field, not on the property, so callers reach
        /// the list only through Presets.
        /// </summary>
        [ChildElement]
        private List<PresetElement> presets = new List<PresetElement>();

        public IEnumerable<PresetElement> Presets
        {
            get
            {
                // Yielding item by item gives callers an iterator they cannot cast back to the
                // List and change.
                foreach (var preset in presets)
                {
                    yield return preset;
                }
            }
        }

        public ApplicationsElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
