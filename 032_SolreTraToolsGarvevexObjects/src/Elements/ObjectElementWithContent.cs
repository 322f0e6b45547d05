/*
 * Base for elements whose data is plain text. Reading a node copies its text into Content, and
 * ToNode writes Content back as the text of a namespaced node built from ElementName and
 * Attributes.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    public abstract class ObjectElementWithContent : ObjectElement
    {
        public string Content { get; set; }

        public ObjectElementWithContent(ObjectElement parent, DomNode node, Global.State state)
            : base(parent, node, state) => Content = node.Content.Text;

        public ObjectElementWithContent(ObjectElement parent, string content, Global.State state) : base(parent, state)
            => Content = content;

        public ObjectElementWithContent(ObjectElement parent, Global.State state) : base(parent, state) {}


        public override DomNode ToNode() =>
            new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace + ElementName, Attributes, Content);
    }
}
