using SolreTra.Tools.Garvevex.Classes.Elements;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A property handler that is derived from class data.
    /// </summary>
    public abstract class PropertyHandlerWithClassData<TPropertyElement> : PropertyHandler where TPropertyElement : IProperty
    {
        protected PropertyHandlerWithClassData(PropertyHandler parentHandler) : base(parentHandler)
        {
        }

        /// <summary>
        /// If the property is from a class, this will be non-null.
        /// </summary>
        public new TPropertyElement Property
        {
            get
            {
                // The base property is cast to the class-data type. A base value of another type
                // throws, and null passes through.
                return (TPropertyElement)base.Property;
            }
            protected set
            {
                base.Property = value;
            }
        }
    }
}
