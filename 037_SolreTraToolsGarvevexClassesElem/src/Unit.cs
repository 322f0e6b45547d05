namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// <see cref="ClassDataElement"/> representation of XSOD element named <c>unit</c>.
    /// </summary>
    /// <remarks>
    /// This element should not be added to, or accessible from, <see cref="UnitsProperty"/> but directly to <see cref="ClassDataElement"/> that will directly (as its first parent) reference values in <see cref="AttributeSet"/> instance, otherwise <see cref="AttributeSetOperationManager.Save(int)"/> will not synchronize element with its <see cref="AttributeSet"/> instance correctly.
    /// </remarks>
    [ElementName("unit", false)]
    public class Unit : ClassDataElementWithContent
    {
        /// <summary>
        /// Gets or sets the value of attribute <c>propId</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>propId</c> element is empty, otherwise value of attribute parsed to code representation defined in <see cref="AttributeSet"/> enum; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited to reflect new value.</value>
        public AttributeSet? PropertyId
        {
            get
            {
                // propId is stored as an integer attribute, so the enum is read through int and
                // converted below.
                var value = AttributePropertyHandler<int>.Get("propId", this);

                if (value == null)
                {
                    return null;
                }

                // The cast does not check the number against AttributeSet. A propId with no
                // matching member still comes back as a non-null value, so callers should not
                // assume it is a defined member.
                return (AttributeSet)value.Value;
            }
            set
            {
                // Casting a null enum to int? gives null, so clearing PropertyId follows the same
                // null rule as the getter, keeping read and write symmetric.
                AttributePropertyHandler<int>.Set("propId", this, (int?)value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>value</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>value</c> element is empty, otherwise value of attribute parsed to integer; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited to reflect new value.</value>
        public int? Value
        {
            get
            {
                return AttributePropertyHandler<int>.Get("value", this);
            }
            set
            {
                AttributePropertyHandler<int>.Set("value", this, value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Unit"/> class.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="Unit"/> instance's parent.</param>
        /// <param name="propId">Initializes the value of attribute <c>propId</c>.</param>
        /// <param name="value">Initializes the value of attribute <c>value</c>.</param>
        /// <param name="content">Initializes an element content.</param>
        public Unit(out Future<ClassDataElement> parentFuture, AttributeSet? propId, int? value, string content)
            : base(out parentFuture, content)
        {
            // Both values may be null. In that case each setter applies its null rule, and the
            // element ends up with no propId or value attribute, only content.
            PropertyId = propId;
            Value = value;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Unit"/> class that is wrapper for existing element.
        /// </summary>
        /// <param name="parent">The parent of new <see cref="Unit"/> instance that must implement <see cref="ClassDataElement"/>.</param>
        /// <param name="node">Existing element's raw data of <see cref="DomNode"/> type.</param>
        public Unit(ClassDataElement parent, DomNode node)
            : base(parent, node)
        {
        }

        /// <inheritdoc />
        public override DomNode ToNode()
        {
            // All attributes are written back, including propId and value as stored.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Content);
        }
    }
}
