using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents an unsignedLong tag in garvevex XML. This is an unsigned 32 bit integer.
    /// </summary>
    [ElementName("unsignedLong")]
    public class UnsignedLong : ObjectElementWithContent, IValue
    {
        /// <summary>
        /// Content is kept as text; the unsigned 32 bit range is not checked.
        /// </summary>
        public UnsignedLong(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public UnsignedLong(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
