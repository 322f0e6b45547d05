namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.Collections;
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// <see cref="ClassDataElement"/> representation of XSOD element named <c>unsignedLong</c>.
    /// </summary>
    [ElementName("unsignedLong", false)]
    public class UnsignedLong : ClassDataElementWithContent, IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UnsignedLong"/> class.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="UnsignedLong"/> instance's parent.</param>
        /// <param name="content">Initializes an element content.</param>
        public UnsignedLong(out Future<ClassDataElement> parentFuture, string content)
            : base(out parentFuture, content)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UnsignedLong"/> class that is wrapper for existing element.
        /// </summary>
        /// <param name="parent">The parent of new <see cref="UnsignedLong"/> instance that must implement <see cref="ClassDataElement"/>.</param>
        /// <param name="node">Existing element's raw data of <see cref="DomNode"/> type.</param>
        public UnsignedLong(ClassDataElement parent, DomNode node)
            : base(parent, node)
        {
        }

        /// <inheritdoc />
        public override DomNode ToNode()
        {
            // As with the other unsigned elements, only the DomConstants.Nil attribute survives
            // into the node. Content is written as given, with no check that it fits an unsigned
            // long.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes.Subset(SubsetKeyOrder.Retain, DomConstants.Nil), Content);
        }
    }
}
