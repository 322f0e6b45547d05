using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     Defines a range with which to validate a property.
    /// </summary>
    [ElementName("range", false)]
    public class Range : ClassDataElement
    {
        /// <summary>
        ///     The low limit of this range.
        /// </summary>
        public NumericAttributeHandler LowLimit { get; private set; }
        /// <summary>
        ///     The high limit of this range.
        /// </summary>
        public NumericAttributeHandler HighLimit { get; private set; }
        
        /// <summary>
        ///     The attribute set of the low limit if the lowlimit attribute is not able to be validated.
        /// </summary>
        public AttributeSet? LowLimitPropertyId
        {
            // Stored as an int attribute but read through a ushort cast, so values outside 0 to
            // 65535 wrap to 16 bits.
            get
            {
                int? data = AttributePropertyHandler<int>.Get("lowLimitPropId", this);
                return (AttributeSet?) (ushort?) data;
            }
            // Writes the integer value of the enum, or null.
            set => AttributePropertyHandler<int>.Set("lowLimitPropId", this, (int?) value);
        }
        
        /// <summary>
        ///     The attribute set of the high limit if the highlimit attribute is not able to be validated.
        /// </summary>
        public AttributeSet? HighLimitPropertyId
        {
            // Same 16-bit narrowing as LowLimitPropertyId.
            get
            {
                int? data = AttributePropertyHandler<int>.Get("highLimitPropId", this);
                return (AttributeSet?) (ushort?) data;
            }
            set => AttributePropertyHandler<int>.Set("highLimitPropId", this, (int?) value);
        }
        
        /// <summary>
        ///     Whether the 0 falls within this range. A range that stradles positive and negative numbers inherently implies zero lies within that range.
        /// </summary>
        public bool? ZeroAllowed
        {
            get => BooleanAttributeHandler.Get("zeroAllowed", this);
            set => BooleanAttributeHandler.Set("zeroAllowed", this, value);
        }

        /// <summary>
        ///     Creates a new range.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is the future the returns the parent of this range when called.
        /// </param>
        public Range(out Helpers.Future<ClassDataElement> parentFuture) : base(out parentFuture)
        {
            // The handlers are tied to the "lowLimit" and "highLimit" attribute names, so the
            // limits live in Attributes and are written out with them. Every other constructor
            // chains through here, so the handlers exist before any limit is set.
            LowLimit = new NumericAttributeHandler(this, "lowLimit");
            HighLimit = new NumericAttributeHandler(this, "highLimit");
        }

        /// <summary>
        ///     Creates a new range with a known low limit.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is the future the returns the parent of this range when called.
        /// </param>
        /// <param name="lowLimit">
        ///     Is the low limit to be validated against.
        /// </param>
        public Range(out Helpers.Future<ClassDataElement> parentFuture, int lowLimit) : this(out parentFuture)
        {
            // Only the low limit is set; the high limit attribute stays as the base left it.
            LowLimit.AsInteger = lowLimit;
        }
        
        /// <summary>
        ///     Creates a new range with a known low limit and high limit.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is the future the returns the parent of this range when called.
        /// </param>
        /// <param name="lowLimit">
        ///     Is the low limit to be validated against.
        /// </param>
        /// <param name="highLimit">
        ///     Is the high limit to be validated against.
        /// </param>
        public Range(out Helpers.Future<ClassDataElement> parentFuture, int? lowLimit, int highLimit) : this(out parentFuture)
        {
            // A null low limit leaves only the high limit in effect.
            LowLimit.AsInteger = lowLimit;
            HighLimit.AsInteger = highLimit;
        }
        
        /// <summary>
        ///     Creates a new range with a known low limit and high limit.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is the future the returns the parent of this range when called.
        /// </param>
        /// <param name="lowLimit">
        ///     Is the low limit to be validated against.
        /// </param>
        /// <param name="highLimit">
        ///     Is the high limit to be validated against.
        /// </param>
        public Range(out Helpers.Future<ClassDataElement> parentFuture, double? lowLimit, double? highLimit) : this(out parentFuture)
        {
            // Either limit may be null, which leaves that side of the range unset.
            LowLimit.AsDouble = lowLimit;
            HighLimit.AsDouble = highLimit;
        }
        
        /// <summary>
        ///     Creates a new range with a known low limit and high limit.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is the future the returns the parent of this range when called.
        /// </param>
        /// <param name="lowLimit">
        ///     Is the low limit to be validated against.
        /// </param>
        /// <param name="highLimit">
        ///     Is the high limit to be validated against.
        /// </param>
        /// <param name="lowLimitPropId">
        ///     Is the low limit error attribute.
        /// </param>
        /// <param name="highLimitPropId">
        ///     Is the high limit error attribute.
        /// </param>
        public Range(out Helpers.Future<ClassDataElement> parentFuture, int lowLimit, int highLimit, AttributeSet lowLimitPropId, AttributeSet highLimitPropId) : this(out parentFuture)
        {
            // Both limits and both error attribute ids are set, so all four attributes are present
            // on the node.
            LowLimit.AsInteger = lowLimit;
            HighLimit.AsInteger = highLimit;
            LowLimitPropertyId = lowLimitPropId;
            HighLimitPropertyId = highLimitPropId;
        }
        
        /// <summary>
        ///     Creates a new range with a known low limit and high limit.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is the future the returns the parent of this range when called.
        /// </param>
        /// <param name="lowLimit">
        ///     Is the low limit to be validated against.
        /// </param>
        /// <param name="highLimit">
        ///     Is the high limit to be validated against.
        /// </param>
        /// <param name="lowLimitPropId">
        ///     Is the low limit error attribute.
        /// </param>
        /// <param name="highLimitPropId">
        ///     Is the high limit error attribute.
        /// </param>
        public Range(out Helpers.Future<ClassDataElement> parentFuture, double lowLimit, double highLimit, AttributeSet lowLimitPropId, AttributeSet highLimitPropId) : this(out parentFuture)
        {
            // Same as the integer overload, but the limits are stored through the double accessor.
            LowLimit.AsDouble = lowLimit;
            HighLimit.AsDouble = highLimit;
            LowLimitPropertyId = lowLimitPropId;
            HighLimitPropertyId = highLimitPropId;
        }

        /// <summary>
        ///     Creates a Range from a DomNode.
        /// </summary>
        /// <param name="parent">
        ///     Is the parent of this range.
        /// </param>
        /// <param name="node">
        ///     Is the DomNode containing the information needed to build the range.
        /// </param>
        public Range(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // The handlers read whatever "lowLimit" and "highLimit" attributes came from the node;
            // no child nodes are parsed.
            LowLimit = new NumericAttributeHandler(this, "lowLimit");
            HighLimit = new NumericAttributeHandler(this, "highLimit");
        }

        /// <summary>
        ///     Converts this range instance back into a DomNode.
        /// </summary>
        /// <returns>
        ///     Returns the DomNode representing this range instance.
        /// </returns>
        public override DomNode ToNode()
        {
            // A range is written with attributes only and no children, so any child nodes of the
            // source element are not kept.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes);
        }
    }
}
