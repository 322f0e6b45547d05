namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    using Elements;
    using SolreTra.Tools.Useful.Extensions;

    /// <summary>
    /// This class is for handling Garvevex nullable <see cref="double"/> value.
    /// </summary>
    public class NullableDoublePropertyHandler : NullableGenericFloatingPropertyHandler<double?, Double>
    {
        /// <summary>
        /// Gets the digits of precision.
        /// </summary>
        /// <value>The digits of precision.</value>
        protected override int DigitsOfPrecision => 13;

        /// <summary>
        /// Instantiates a new instance of the <see cref="NullableDoublePropertyHandler"/> class.
        /// </summary>
        /// <param name="parentHandler">The parent <see cref="PropertyHandler"/>.</param>
        /// <param name="property">The handled property.</param>
        /// <param name="indexer">The property indexer.</param>
        /// <param name="objectValue">The default value supplied by the class that this handler is being used to represent.</param>
        /// <param name="state">The object state.</param>
        public NullableDoublePropertyHandler(PropertyHandler parentHandler, SolreTra.Tools.Garvevex.Classes.Elements.IProperty property, int indexer, IValueContainer objectValue, SolreTra.Tools.Garvevex.Objects.Global.State state) : base(parentHandler, property, indexer, objectValue, _ => default, state)
        {
        }

        public NullableDoublePropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, SolreTra.Tools.Garvevex.Objects.Global.State state) : base(parentHandler, property, indexer, objectValue, i => Classes.Elements.IValueExtensions.As<Classes.Elements.Double>(defaultElementFunc(i)) is { } element ? element.Content.ToDouble() : default(double?), state)
        {
        }

        /// <summary>
        /// Creates the <see cref="Double"/> from the value specified.
        /// </summary>
        /// <param name="parentContainer">The <see cref="IValueParent"/> which holds the element.</param>
        /// <param name="value">The value.</param>
        /// <returns>The <see cref="Double"/> value equivalent of the value passed in.</returns>
        protected override Double CreateElement(IValueParent parentContainer, double? value)
        {
            // The element is built with the parent's object element when there is one, so it is
            // tied to its container before the value is written.
            var element = new Double(parentContainer?.AsObjectElement(), State);

            // The numeric text is restored into the element before attaching, so the parent never
            // sees an empty element. A null value restores null content.
            this.ValueToElementState(value).Restore(element);

            // A null parent yields a detached element that only the caller holds.
            if (parentContainer != null)
            {
                // Assigning the element here replaces whatever value the container held before.
                parentContainer.Value = element;
            }

            return element;
        }

        /// <summary>
        /// Converts a value to an <see cref="ElementState" />.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The created <see cref="ElementState" /> from the value specified.</returns>
        protected override SolreTra.Tools.Garvevex.Objects.Elements.ElementState ValueToElementState(double? value) => new SolreTra.Tools.Garvevex.Objects.Elements.ElementState(value?.AsString());

        /// <summary>
        /// Converts an element to its appropriate value.
        /// </summary>
        /// <param name="content">The element content.</param>
        /// <returns>The value from the supplied element.</returns>
        protected override double? ElementToValue(ObjectElementWithContent content) => content.Null ? (double?)null : content.Content.ToDouble(ParseFailureHandlingOptions.ReturnDefault);

        /// <summary>
        /// These flags are what callers see as this handler's kind, so changing them changes how
        /// the handler is chosen and treated elsewhere.
        /// </summary>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Array | PropertyHandlerTypes.UnsignedShort;
    }
}
