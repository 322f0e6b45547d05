namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.Collections;
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// <see cref="ClassDataElement"/> representation of XSOD element named <c>unsignedShort</c>.
    /// </summary>
    [ElementName("unsignedShort", false)]
    public class UnsignedShort : ClassDataElementWithContent, IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UnsignedShort"/> class.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="UnsignedShort"/> instance's parent.</param>
        /// <param name="content">Initializes an element content.</param>
        public UnsignedShort(out Future<ClassDataElement> parentFuture, string content)
            : base(out parentFuture, content)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UnsignedShort"/> class that is wrapper for existing element.
        /// </summary>
        /// <param name="parent">The parent of new <see cref="UnsignedShort"/> instance that must implement <see cref="ClassDataElement"/>.</param>
        /// <param name="node">Existing element's raw data of <see cref="DomNode"/> type.</param>
        public UnsignedShort(ClassDataElement parent, DomNode node)
            : base(parent, node)
        {
        }

        /// <inheritdoc />
        public override DomNode ToNode()
        {
            // Attributes are cut down to DomConstants.Nil alone, so extra attributes on a wrapped
            // node are lost on output. Content is written without checking that it fits an
            // unsigned short.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes.Subset(SubsetKeyOrder.Retain, DomConstants.Nil), Content);
        }
    }
}
