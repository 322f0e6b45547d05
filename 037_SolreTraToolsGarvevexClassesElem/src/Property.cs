using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     Defines a property or property definition.
    /// </summary>
    [ElementName("propertyDefn", true)]
    [ElementName("property", false)]
    public class Property : ClassDataElement
    {
        /// <summary>
        ///     The name of this property.
        /// </summary>
        public string Name
        {
            get => StringAttributeHandler.Get("name", this);
            set => StringAttributeHandler.Set("name", this, value);
        }

        /// <summary>
        ///     The id of this property.
        /// </summary>
        public AttributeSet? Id
        {
            // The attribute is stored as an int but exposed as an AttributeSet through a ushort
            // cast. That cast keeps only the low 16 bits, so a stored 70000 reads back as 4464,
            // and a negative value also wraps.
            get
            {
                int? data = AttributePropertyHandler<int>.Get("id", this);
                return (AttributeSet?) (ushort?) data;
            } 
            // The enum is written as its integer value; null passes through as a null int.
            set => AttributePropertyHandler<int>.Set("id", this, (int?) value);
        }

        /// <summary>
        ///     The type of data this property expects.
        /// </summary>
        public string Type
        {
            get => StringAttributeHandler.Get("type", this);
            set => StringAttributeHandler.Set("type", this, value);
        }

        /// <summary>
        ///     The ASHRAE defined id of this property.
        /// </summary>
        public AttributeSet? PropertyId
        {
            get
            {
                // Same conversion as Id: the int attribute is narrowed to ushort before becoming
                // an AttributeSet, so values above 65535 wrap.
                int? data = AttributePropertyHandler<int>.Get("propId", this);
                return (AttributeSet?) (ushort?) data;
            }
            // Stored back as the int value of the enum.
            set => AttributePropertyHandler<int>.Set("propId", this, (int?) value);
        }
        
        /// <summary>
        ///     Whether this property is writable at lower levels.
        /// </summary>
        public bool? Writeable
        {
            // Each boolean flag below is kept under a short attribute key. The keys are
            // case-sensitive, so "DP", "DU" and "ES" are distinct from any lower-case
            // single-letter keys.
            get => BooleanAttributeHandler.Get("w", this);
            set => BooleanAttributeHandler.Set("w", this, value);
        }
        
        /// <summary>
        ///     Whether this property is writable at a priority at lower levels.
        /// </summary>
        public bool? PriorityAllowedOnWrite
        {
            get => BooleanAttributeHandler.Get("z", this);
            set => BooleanAttributeHandler.Set("z", this, value);
        }
        
        /// <summary>
        ///     Whether this property is executable on write.
        /// </summary>
        public bool? ExecutableOnWrite
        {
            get => BooleanAttributeHandler.Get("e", this);
            set => BooleanAttributeHandler.Set("e", this, value);
        }
        
        /// <summary>
        ///     Whether this property is configurable.
        /// </summary>
        public bool? Configurable
        {
            get => BooleanAttributeHandler.Get("c", this);
            set => BooleanAttributeHandler.Set("c", this, value);
        }
        
        /// <summary>
        ///     Whether this property is the default attribute.
        /// </summary>
        public bool? DefaultAttribute
        {
            get => BooleanAttributeHandler.Get("d", this);
            set => BooleanAttributeHandler.Set("d", this, value);
        }
        
        /// <summary>
        ///     Whether this property is internal.
        /// </summary>
        public bool? Internal
        {
            get => BooleanAttributeHandler.Get("i", this);
            set => BooleanAttributeHandler.Set("i", this, value);
        }
        
        /// <summary>
        ///     Whether a value is not required for this property.
        /// </summary>
        public bool? ValueNotRequired
        {
            get => BooleanAttributeHandler.Get("n", this);
            set => BooleanAttributeHandler.Set("n", this, value);
        }
        
        /// <summary>
        ///     Whether this property needs to maintain its value in the event of a panel loss.
        /// </summary>
        public bool? Archive
        {
            get => BooleanAttributeHandler.Get("a", this);
            set => BooleanAttributeHandler.Set("a", this, value);
        }
        
        /// <summary>
        ///     Whether this property is a key attribute.
        /// </summary>
        public bool? KeyAttribute
        {
            get => BooleanAttributeHandler.Get("k", this);
            set => BooleanAttributeHandler.Set("k", this, value);
        }
        
        /// <summary>
        ///     Whether this property is an input.
        /// </summary>
        public bool? Input
        {
            get => BooleanAttributeHandler.Get("p", this);
            set => BooleanAttributeHandler.Set("p", this, value);
        }
        
        /// <summary>
        ///     Whether this property is associated with reliability.
        /// </summary>
        public bool? AssociateToReliability
        {
            get => BooleanAttributeHandler.Get("r", this);
            set => BooleanAttributeHandler.Set("r", this, value);
        }
        
        /// <summary>
        ///     Whether this property is refreshing.
        /// </summary>
        public bool? PmiRefreshing
        {
            get => BooleanAttributeHandler.Get("f", this);
            set => BooleanAttributeHandler.Set("f", this, value);
        }

        /// <summary>
        ///     Whether this property is required for BACnet devices.
        /// </summary>
        public bool? BacNetRequiredAttribute
        {
            get => BooleanAttributeHandler.Get("q", this);
            set => BooleanAttributeHandler.Set("q", this, value);
        }
        
        /// <summary>
        ///     Whether this property is optional for BACnet devices.
        /// </summary>
        public bool? BacNetOptionalAttribute
        {
            get => BooleanAttributeHandler.Get("o", this);
            set => BooleanAttributeHandler.Set("o", this, value);
        }

        /// <summary>
        ///     Whether this property redirects it's default value to an attribute.
        /// </summary>
        public bool? RedirectDefaultValueToAttribute
        {
            get => BooleanAttributeHandler.Get("v", this);
            set => BooleanAttributeHandler.Set("v", this, value);
        }

        /// <summary>
        ///     Whether this property's enumerated set can be modified.
        /// </summary>
        public bool? EnumSetModifiable
        {
            get => BooleanAttributeHandler.Get("ES", this);
            set => BooleanAttributeHandler.Set("ES", this, value);
        }
        
        /// <summary>
        ///     Whether this property's display precision can be modified.
        /// </summary>
        public bool? DisplayPrecisionModifiable
        {
            get => BooleanAttributeHandler.Get("DP", this);
            set => BooleanAttributeHandler.Set("DP", this, value);
        }
        
        /// <summary>
        ///     Whether this property's display units can be modified.
        /// </summary>
        public bool? DisplayUnitsModifiable
        {
            get => BooleanAttributeHandler.Get("DU", this);
            set => BooleanAttributeHandler.Set("DU", this, value);
        }

        /// <summary>
        ///     The default value of the property.
        /// </summary>
        public IValue DefaultValue { get; set; }
        
        /// <summary>
        ///     The unique property of the property.
        /// </summary>
        public UniqueProperty UniqueProperty { get; set; }

        /// <summary>
        /// Creates a new property definition.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is an Future&lt;ClassDataElement> that will return this object when it is passed.
        /// </param>
        /// <param name="id">
        ///     Is the id of this property.
        /// </param>
        public Property(out Helpers.Future<ClassDataElement> parentFuture, int id) : base(out parentFuture)
        {
            // The int is narrowed through ushort, so an id outside 0 to 65535 is stored as its
            // wrapped 16-bit value rather than as given.
            Id = (AttributeSet?) (ushort?) id;
        }

        /// <summary>
        ///     Constructs a new Property for the sake of forward referencing a parent class.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is an Future&lt;ClassDataElement> that will return this object when it is passed.
        /// </param>
        /// <param name="uniqueProperty">
        ///     Is the unique property of this property.
        /// </param>
        /// <param name="defaultValue">
        ///     Is the default value of this property.
        /// </param>
        public Property(out Helpers.Future<ClassDataElement> parentFuture, UniqueProperty uniqueProperty, IValue defaultValue) : base(out parentFuture)
        {
            DefaultValue = defaultValue;
            UniqueProperty = uniqueProperty;
        }

        /// <summary>
        ///     Constructs a new Property from a DomNode.
        /// </summary>
        /// <param name="parent">
        ///     Is the ClassDataElement that will be the parent of this Property.
        /// </param>
        /// <param name="node">
        ///     Is the DomNode that holds the information to construct a Property.
        /// </param>
        public Property(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // Each child becomes either the UniqueProperty or the DefaultValue. When several
            // children of the same kind appear, the last one read wins.
            foreach (DomNode childNode in node.Content)
            {
                ClassDataElement classDataElement = ClassDataElementFactory.Create(this, childNode);

                // UniqueProperty is tested first, so if a UniqueProperty also implemented IValue
                // it would still be taken as the unique property.
                if (classDataElement is UniqueProperty)
                {
                    UniqueProperty = (UniqueProperty) classDataElement;
                    continue;
                }

                if (classDataElement is IValue)
                {
                    DefaultValue = (IValue) classDataElement;
                }
                else
                {
                    // Any other child kind stops construction, so a property tag with an
                    // unexpected child cannot be loaded.
                    throw new System.Exception("Only UniqueProperty or a default value tag can be a child of the property tag.");
                }
            }
        }

        /// <summary>
        ///     Converts this Property back into a DomNode.
        /// </summary>
        /// <returns>
        ///     Returns the DomNode of this Property.
        /// </returns>
        public override DomNode ToNode()
        {
            // Children are written with UniqueProperty first, then the default value. This order
            // can differ from the order they had in the source node.
            System.Collections.Generic.List<DomNode> children = new System.Collections.Generic.List<DomNode>();
            if (UniqueProperty != null)
            {
                children.Add(UniqueProperty.ToNode());
            }

            if (DefaultValue != null)
            {
                // The cast assumes every IValue used here is also a ClassDataElement; one that is
                // not would throw an InvalidCastException.
                children.Add(((ClassDataElement) DefaultValue).ToNode());
            }
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, children.ToArray());
        }
    }
}
