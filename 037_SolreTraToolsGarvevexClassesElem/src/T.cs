namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// <see cref="ClassDataElement"/> representation of XSOD element named <c>t</c>.
    /// </summary>
    [ElementName("t", false)]
    public class T : ClassDataElementWithContent
    {
        /// <summary>
        /// Gets or sets the value of attribute <c>id</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>id</c> element is empty, otherwise value of attribute parsed to integer; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public int? Id
        {
            get
            {
                // The same "id" string is used by the getter and the setter; changing one without
                // the other breaks round-tripping.
                return AttributePropertyHandler<int>.Get("id", this);
            }
            set
            {
                AttributePropertyHandler<int>.Set("id", this, value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="T"/> class that is wrapper for existing element.
        /// </summary>
        /// <param name="parent">The parent of new <see cref="T"/> instance that must implement <see cref="ClassDataElement"/>.</param>
        /// <param name="node">Existing element's raw data of <see cref="DomNode"/> type.</param>
        public T(ClassDataElement parent, DomNode node)
            : base(parent, node)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="T"/> class.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="T"/> instance's parent.</param>
        /// <param name="id">Initializes the value of attribute <c>id</c>.</param>
        /// <param name="content">Initializes an element content.</param>
        public T(out Future<ClassDataElement> parentFuture, int id, string content)
            : base(out parentFuture, content)
        {
            // Id is set only after the base constructor has built the element, so the attribute
            // lands on it. Because the parameter is a plain int, a T made this way always carries
            // an id. The wrapper constructor leaves whatever the node already had.
            Id = id;
        }

        /// <inheritdoc />
        public override DomNode ToNode()
        {
            // Every attribute and the content are written back unchanged. The unsigned value
            // elements, by contrast, keep only the DomConstants.Nil attribute.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Content);
        }
    }
}
