using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents a short tag in garvevex XML. This is a signed 16 bit number.
    /// </summary>
    [ElementName("short")]
    public class Short : ObjectElementWithContent, IValue
    {
        /// <summary>
        /// The text is not range-checked against 16 bits; any string is kept as is.
        /// </summary>
        public Short(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public Short(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
