namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Useful.DataStructures;
    using System.Linq;

    [ElementName("arrayProp", false)]

    public class ArrayProperty : ClassDataElement, IProperty, IListProperty
    {
        /// <summary>
        /// Gets the unique property.
        /// </summary>
        /// <value>
        /// The unique property.
        /// </value>
        public UniqueProperty UniqueProperty { get; private set; }

        /// <summary>
        /// Gets the size.
        /// </summary>
        /// <value>
        /// The size.
        /// </value>
        public int? Size
        {
            get
            {
                return AttributePropertyHandler<int>.Get("size", this);
            }
            set
            {
                AttributePropertyHandler<int>.Set("size", this, value);
            }
        }

        /// <summary>
        /// Gets the type.
        /// </summary>
        /// <value>
        /// The type.
        /// </value>
        public string Type
        {
            get
            {
                return StringAttributeHandler.Get("type", this);
            }
            set
            {
                StringAttributeHandler.Set("type", this, value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ArrayProperty"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="node">The node.</param>
        public ArrayProperty(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // Only the first child node is read; any further children are ignored. With no
            // children, the argument passed is null.
            this.UniqueProperty = ClassDataElementFactory.Create<UniqueProperty>(this, node.Content.FirstOrDefault());
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ArrayProperty" /> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="uniqueProp">The unique prop.</param>
        public ArrayProperty(out Helpers.Future<ClassDataElement> parentFuture, string type, UniqueProperty uniqueProp) : base(out parentFuture)
        {
            // The parent of uniqueProp is not set here; the caller must satisfy that element's own
            // future.
            this.UniqueProperty = uniqueProp;
            this.Type = type;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ArrayProperty" /> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="size">The size.</param>
        /// <param name="uniqueProp">The unique prop.</param>
        public ArrayProperty(out Helpers.Future<ClassDataElement> parentFuture, string type, int size, UniqueProperty uniqueProp) : base(out parentFuture)
        {
            this.UniqueProperty = uniqueProp;
            this.Type = type;
            // Size is stored as an attribute string, so it ends up in the serialized node.
            this.Size = size;
        }

        public override DomNode ToNode()
        {
            if (this.UniqueProperty == null)
            {
                // Unlike Array and BitsProperty, the name gets no namespace prefix here.
                return new DomNode(DomName.Get(ElementName), this.Attributes);
            }
            else
            {
                return new DomNode(DomName.Get(ElementName), this.Attributes, new DomNode[] { UniqueProperty.ToNode() });
            }
        }
    }
}
