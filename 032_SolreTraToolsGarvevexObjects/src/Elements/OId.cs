/*
 * Maps the oid element to a text-content value element, which the factory builds through the
 * (parent, node, state) constructor.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents an object id in garvevex XML.
    /// </summary>
    [ElementName("oid")]
    public class OId : ObjectElementWithContent, IValue
    {
        public OId(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public OId(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
