namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.Collections;
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// <see cref="ClassDataElement"/> representation of XSOD element named <c>unsignedByte</c>.
    /// </summary>
    [ElementName("unsignedByte", false)]
    public class UnsignedByte : ClassDataElementWithContent, IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UnsignedByte"/> class.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="UnsignedByte"/> instance's parent.</param>
        /// <param name="content">Initializes an element content.</param>
        public UnsignedByte(out Future<ClassDataElement> parentFuture, string content)
            : base(out parentFuture, content)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UnsignedByte"/> class that is wrapper for existing element.
        /// </summary>
        /// <param name="parent">The parent of new <see cref="UnsignedByte"/> instance that must implement <see cref="ClassDataElement"/>.</param>
        /// <param name="node">Existing element's raw data of <see cref="DomNode"/> type.</param>
        public UnsignedByte(ClassDataElement parent, DomNode node)
            : base(parent, node)
        {
        }

        /// <inheritdoc />
        public override DomNode ToNode()
        {
            // Only the DomConstants.Nil attribute is kept from Attributes; any other attribute
            // read from an existing node is dropped when it is written back. The content is not
            // range-checked for a byte here and goes out as stored.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes.Subset(SubsetKeyOrder.Retain, DomConstants.Nil), Content);
        }
    }
}
