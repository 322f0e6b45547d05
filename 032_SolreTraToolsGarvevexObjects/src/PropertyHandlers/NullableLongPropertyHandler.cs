using System;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Objects.Global;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;
using Long = SolreTra.Tools.Garvevex.Objects.Elements.Long;
using ClassDataLong = SolreTra.Tools.Garvevex.Classes.Elements.Long;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A convenience class that represents how a Garvevex property value interacts with the Garvevex framework
    /// based on a long data type.
    /// </summary>
    public class NullableLongPropertyHandler : NullableGenericIntegerPropertyHandler<int?, Long>
    {
        #region Constructors

        /// <summary>
        /// Convenience constructor for the Long property handler.
        /// </summary>
        /// <param name="parentHandler">
        /// The parent handler that contains the element utilized by the current property handler.
        /// </param>
        /// <param name="property">The information about the property associated with the property handler..</param>
        /// <param name="indexer">A positional indexer that is used when retrieving information from the underlying element.</param>
        /// <param name="objectValue">
        /// The element that the property handler stores its underlying element within.
        /// </param>
        /// <param name="defaultElementFunc">A function that returns the default Garvevex long for the given event.</param>
        public NullableLongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue,
                i => defaultElementFunc(i).As<ClassDataLong>() is { } element
                    ? element.Content.ToInt32(ParseFailureHandlingOptions.LogFailureAndContinue)
                    : default(int?),
                    state)
        {
        }

        /// <summary>
        /// Convenience constructor for the Long property handler.
        /// </summary>
        /// <param name="parentHandler">
        /// The parent handler that contains the element utilized by the current property handler.
        /// </param>
        /// <param name="property">The information about the property associated with the property handler..</param>
        /// <param name="indexer">A positional indexer that is used when retrieving information from the underlying element.</param>
        /// <param name="objectValue">
        /// The element that the property handler stores its underlying element within.
        /// </param>
        public NullableLongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => null, state)
        {
        }

        #endregion

        #region Handler Implementation

        protected override Long CreateElement(IValueParent parentContainer, int? value)
        {
            Long element = new Long(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(element);
            if (parentContainer != null) parentContainer.Value = element;
            return element;
        }

        protected override ElementState ValueToElementState(int? value)
        {
            // A null value gives null content, so the element is written as null instead of
            // holding an empty number.
            return new ElementState(value?.AsString());
        }

        protected override int? ElementToValue(ObjectElementWithContent content)
        {
            // Unparsable content is logged and the handler goes on, so reading a bad element does
            // not throw here.
            return content.Null ? default(int?) : content.Content.ToInt32(ParseFailureHandlingOptions.LogFailureAndContinue);
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom
            | PropertyHandlerTypes.UnsignedShort;

        #endregion
    }
}
