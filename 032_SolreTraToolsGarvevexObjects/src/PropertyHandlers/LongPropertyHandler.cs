using System;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.Extensions;
using Long = SolreTra.Tools.Garvevex.Objects.Elements.Long;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// Property handler for a <see cref="Long"/> property type.
    /// </summary>
    public class LongPropertyHandler : GenericIntegerPropertyHandler<int, Long>
    {
        /// <summary>
        /// Creates a LongPropertyHandler, specifying an indexer and a value container holding the property, and State of the object being edited.
        /// If no default element is provided, the value is assumed to be 0.
        /// </summary>
        /// <param name="parentHandler">Handler of this item's parent.</param>
        /// <param name="property">Attribute that handler will manage handling.</param>
        /// <param name="indexer">Position of attribute in element data, which is contained in valueContainer.</param>
        /// <param name="objectValue">ValueContainer that has the attribute at the specified indexer.</param>
        /// <param name="state">The current state of the object being edited.</param>
        public LongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _=>0, state)
        {}

        public LongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.Long>()?.Content.ToInt32() ?? 0, state)
        {}


        /// <summary>
        ///     Creates a Long element holding the value, and sets it as the value of the parent container if one is provided.
        /// </summary>
        /// <param name="parentContainer">Container in which to create the element.</param>
        /// <param name="value">Integer value to create a long from.</param>
        /// <returns>The new Long element.</returns>
        protected override Long CreateElement(IValueParent parentContainer, int value)
        {
            // A null parent gives an unattached element that is only returned.
            var newLong = new Long(parentContainer?.AsObjectElement(), State);

            // The value is written through the same element state used elsewhere, so creation and
            // later changes store identical text.
            ValueToElementState(value).Restore(newLong);
            // Only attached when a parent is given, matching a parentless Long.
            if (parentContainer != null) parentContainer.Value = newLong;

            return newLong;
        }


        /// <summary>
        ///     Converts a value to an element state.
        /// </summary>
        /// <param name="value">Integer value to be converted.</param>
        /// <returns>The element state holding the value.</returns>
        protected override ElementState ValueToElementState(int value)
        {
            // The integer is stored as text content of the element.
            return new ElementState(value.AsString());
        }


        /// <summary>
        /// Converts a <see cref="Long"/> to an integer value.
        /// </summary>
        /// <param name="content">The Long element.</param>
        /// <returns>The integer value of the element's content.</returns>
        protected override int ElementToValue(ObjectElementWithContent content)
        {
            // Reads the text content back as a 32-bit integer, the inverse of the conversion
            // above.
            return content.Content.ToInt32();
        }

        ///<inheritdoc />
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Long;
    }
}
