using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A handler for creating hex binary elements.
    /// </summary>
    public class HexBinaryPropertyHandler : GenericPropertyHandler<HexBinary, Elements.HexBinary, StringProperty>
    {
        //#####################################################################
        #region Construction
        
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">The parent property handler.  Can be null.</param>
        /// <param name="property">The metadata regarding the property.</param>
        /// <param name="indexer">The index of this property.  If greater than 0, then
        /// the property is a repeating property.</param>
        /// <param name="objectValue">The value on the object in which this property is a part.</param>
        /// <param name="defaultElementFunc">Gets the default element
        /// at a given property location.</param>
        /// <param name="state">The state of the application.</param>
        public HexBinaryPropertyHandler(
            PropertyHandler parentHandler,
            IProperty property,
            int indexer,
            IValueContainer objectValue,
            Func<int, Classes.Elements.IValue> defaultElementFunc,
            State state) : base(parentHandler, property, indexer, objectValue, i =>
            {
                // Returns the default value when there is no hex binary default at this location,
                // so a missing or mistyped default does not throw.
                var default_ = defaultElementFunc(i).As<Classes.Elements.HexBinary>();

                if (default_ == null)
                {
                    return default(HexBinary);
                }
                else
                {
                    return new HexBinary(default_.Content);
                }
            }, state)
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">The parent property handler.  Can be null.</param>
        /// <param name="property">The metadata regarding the property.</param>
        /// <param name="indexer">The index of this property.  If greater than 0, then
        /// the property is a repeating property.</param>
        /// <param name="objectValue">The value on the object in which this property is a part.</param>
        /// <param name="state">The state of the application.</param>
        public HexBinaryPropertyHandler(
            PropertyHandler parentHandler,
            IProperty property,
            int indexer,
            IValueContainer objectValue,
            State state) : base(parentHandler, property, indexer, objectValue, _ => default(HexBinary), state)
        {
        }
        #endregion

        //#####################################################################
        #region Methods

        /// <summary>
        /// Creates a new hex binary element.
        /// </summary>
        /// <param name="parentContainer">The parent container of the element.  Can be
        /// null.</param>
        /// <param name="value">The value to initialize the element with.</param>
        /// <returns>The element.</returns>
        protected override Elements.HexBinary CreateElement(IValueParent parentContainer, HexBinary value)
        {
            var element = new Elements.HexBinary(parentContainer?.AsObjectElement(), this.State);
            // The value goes through its string form into the element state, the same form that
            // ElementToValue reads back.
            this.ValueToElementState(value).Restore(element);

            // With no parent the element is left detached and only returned.
            if (parentContainer != null)
            {
                parentContainer.Value = element;
            }

            return element;
        }

        /// <summary>
        /// Converts a value to an element state.
        /// </summary>
        /// <param name="value">The value to convert.</param>
        /// <returns>The element state.</returns>
        protected override ElementState ValueToElementState(HexBinary value)
        {
            return new ElementState(value.ToString());
        }

        /// <summary>
        /// Converts an element to a value.
        /// </summary>
        /// <param name="content">The element to convert.</param>
        /// <returns>The value.</returns>
        protected override HexBinary ElementToValue(ObjectElementWithContent content)
        {
            if (content.Content == null)
            {
                // An element with no content maps to this handler's default, not to an empty
                // value.
                return this.Default;
            }

            return new HexBinary(content.Content);
        }

        /// <summary>
        /// Validates the hex binary type against the data type constraints.
        /// </summary>
        /// <returns>A list of failures, empty list if none.</returns>
        protected override List<Failure> ValidateDataType()
        {
            var toReturn = new List<Failure>();

            var stringProp = this.Property;
            if (stringProp != null)
            {
                // Each byte is two hex characters, so a Size of 4 allows 8 characters.
                var size = stringProp.Size * 2; // Convert from bytes to string lengths
                var contentLength = this.Value.ToString().Length;

                // Only content that is too long is reported; shorter content passes. When Size is
                // null the lifted product is null, this comparison is false, and no failure is
                // raised.
                if (size < contentLength)
                {
                    var failure = new Failure(
                        "failure.size.exceeded",
                        Severity.Error,
                        this.State.Strings,
                        this,
                        stringProp.Size);

                    // The suggestion keeps the first Size*2 characters, so with Size 4 the value
                    // "0A1B2C3D4E" becomes "0A1B2C3D". The preview text is computed now, but the
                    // fix re-reads the value when it is applied.
                    failure.AddSuggestions(
                       new Suggestion(
                           "suggestion.hexbinary.size.truncate",
                           this.State.Strings,
                           () => { this.Value = new HexBinary(this.Value.ToString().Substring(0, stringProp.Size.Value * 2)); },
                           stringProp.Size,
                           this.Value.ToString().Substring(0, stringProp.Size.Value * 2)
                           )
                       );

                    toReturn.Add(failure);
                }
            }

            return toReturn;
        }

        /// <summary>
        /// Gets the type of handler.
        /// </summary>
        public override PropertyHandlerTypes HandlerType { get => PropertyHandlerTypes.HexBinary; }
        #endregion
    }
}
