using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents a string tag in garvevex XML. Note that the lack of a content value implies an empty string value.
    /// </summary>
    [ElementName("string")]
    public class String : ObjectElementWithContent, IValue
    {
        /// <summary>
        /// Separates a null string from an empty one: when the element is not flagged Null, missing
        /// content is turned into "" so an empty tag reads back as an empty value.
        /// </summary>
        public String(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state)
        {
            // If it's not null and we got no content, it should be an empty string
            if (!Null && Content == null)
                Content = "";
        }

        public String(ObjectElement parent, Global.State state) : base(parent, state) { }
    }
}
