using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents a time tag in garvevex XML. This uses the ISO standard for representation (HH:MM:SS).
    /// </summary>
    [ElementName("time")]
    public class Time : ObjectElementWithContent, IValue
    {
        /// <summary>
        /// Content is kept as text; the HH:MM:SS format is not checked.
        /// </summary>
        public Time(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public Time(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
