using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents an unsignedByte tag in garvevex XML. This is an unsigned 8 bit integer.
    /// </summary>
    [ElementName("unsignedByte")]
    public class UnsignedByte : ObjectElementWithContent, IValue
    {
        /// <summary>
        /// Content is kept as text; the 0 to 255 range is not checked.
        /// </summary>
        public UnsignedByte(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public UnsignedByte(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
