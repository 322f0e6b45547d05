using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents an unsignedShort tag in garvevex XML. This is an unsigned 16 bit integer.
    /// </summary>
    [ElementName("unsignedShort")]
    public class UnsignedShort : ObjectElementWithContent, IValue
    {
        /// <summary>
        /// Content is kept as text; the 0 to 65535 range is not checked.
        /// </summary>
        public UnsignedShort(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public UnsignedShort(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
