using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents an objref in garvevex XML.
    /// </summary>
    /// <remarks>
    /// Typically this element is embedded in a property within an XML of kind value.
    /// </remarks>
    [ElementName("objref")]
    public class ObjectReference : ObjectElementWithContent, IReferenceElement, IValue
    {
        /// <summary>
        /// Holds the reference text as plain content; nothing is parsed or resolved here.
        /// </summary>
        public ObjectReference(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public ObjectReference(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
