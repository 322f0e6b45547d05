namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.DataStructures;
    using System.Collections.Generic;
    using System.Linq;

    /// <seealso cref="ClassDataElement" />
    /// <seealso cref="IProperty" />
    [ElementName("bitsProp", false)]

    public class BitsProperty : ClassDataElement, IProperty
    {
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
        /// Gets the set.
        /// </summary>
        /// <value>
        /// The set.
        /// </value>
        public EnumSet? Set
        {
            get
            {
                var set = AttributePropertyHandler<int>.Get("set", this);
                // Reads the attribute as int and narrows it through ushort, so values above 65535
                // wrap.
                return set == null ? (EnumSet?)null : (EnumSet)(ushort)set;
            }
            set
            {
                // Null removes the attribute; otherwise the enum's numeric value is stored.
                AttributePropertyHandler<int>.Set("set", this, value == null ? (int?)null : (int)value);
            }
        }

        /// <summary>
        /// Gets the set property identifier.
        /// </summary>
        /// <value>
        /// The set property identifier.
        /// </value>
        public AttributeSet? SetPropertyId
        {
            get
            {
                var set = AttributePropertyHandler<int>.Get("setPropId", this);
                return set == null ? (AttributeSet?)null : (AttributeSet)(ushort)set;
            }
            set
            {
                AttributePropertyHandler<int>.Set("setPropId", this, value == null ? (int?)null : (int)value);
            }
        }

        /// <summary>
        /// Gets the dictionary.
        /// </summary>
        /// <value>
        /// The dictionary.
        /// </value>
        public Dictionary Dictionary { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="BitsProperty"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="node">The node.</param>
        public BitsProperty(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // Only the first child node is used as the dictionary.
            this.Dictionary = ClassDataElementFactory.Create<Dictionary>(this, node.Content.FirstOrDefault());
        }

        /// <summary>
        /// Instances built this way have no Dictionary, so ToNode would fail unless one is assigned
        /// first.
        /// </summary>
        public BitsProperty(out Helpers.Future<ClassDataElement> parentFuture, EnumSet? set = null, AttributeSet? setPropertyId = null, int? size = null) : base(out parentFuture)
        {
            this.Set = set;
            this.SetPropertyId = setPropertyId;
            this.Size = size;
        }

        public override DomNode ToNode()
        {
            return new DomNode(DomConstants.JalberioNamespace + this.ElementName,
                this.Attributes,
                new DomNode[] { this.Dictionary.ToNode() });
        }
    }
}
