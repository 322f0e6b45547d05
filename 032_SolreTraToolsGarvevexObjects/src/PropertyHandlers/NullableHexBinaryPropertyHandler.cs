using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Validations;
using System;
using SolreTra.Tools.Garvevex.Objects.Global;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;
using ClassDataHexBinary = SolreTra.Tools.Garvevex.Classes.Elements.HexBinary;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A convenience class that represents how a Garvevex property value interacts with the Garvevex framework
    /// based on a HexBinary data type.
    /// </summary>
    public class NullableHexBinaryPropertyHandler : NullableGenericPropertyHandler<HexBinary?, Elements.HexBinary, StringProperty>
    {
        #region Constructors

        /// <summary>
        /// Convenience constructor for the HexBinary property handler.
        /// </summary>
        /// <param name="parentHandler">
        /// The parent handler that contains the element utilized by the current property handler.
        /// </param>
        /// <param name="property">The information about the property associated with the property handler..</param>
        /// <param name="indexer">A positional indexer that is used when retrieving information from the underlying element.</param>
        /// <param name="objectValue">
        /// The element that the property handler stores its underlying element within.
        /// </param>
        /// <param name="defaultElementFunc">A function that returns the default Garvevex hexbinary for the given property.</param>
        /// <param name="state">The state information that is shared between all handlers for a given property.</param>
        public NullableHexBinaryPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
           IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state)
           : base(parentHandler, property, indexer, objectValue,
               i => defaultElementFunc(i).As<ClassDataHexBinary>() is { } element
                   ? new HexBinary(element.Content)
                   : default(HexBinary?), state)
        {
        }


        /// <summary>
        /// Convenience constructor for the HexBinary property handler.
        /// </summary>
        /// <param name="parentHandler">
        /// The parent handler that contains the element utilized by the current property handler.
        /// </param>
        /// <param name="property">The information about the property associated with the property handler..</param>
        /// <param name="indexer">A positional indexer that is used when retrieving information from the underlying element.</param>
        /// <param name="objectValue">
        /// The element that the property handler stores its underlying element within.
        /// </param>
        /// <param name="state">The state information that is shared between all handlers for a given property.</param>
        public NullableHexBinaryPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => default(HexBinary?), state)
        {
        }

        #endregion

        #region Handler Implementation

        protected override Elements.HexBinary CreateElement(IValueParent parentContainer, HexBinary? value)
        {
            Elements.HexBinary element = new Elements.HexBinary(parentContainer?.AsObjectElement(), State);
            // Content is applied through the same ElementState used by in-place updates, so new
            // and updated elements hold identical text.
            ValueToElementState(value).Restore(element);
            // Attaching to the parent is left out when no parent is given, as for
            // GetDefaultElement called without one.
            if (parentContainer != null) parentContainer.Value = element;
            return element;
        }

        protected override ElementState ValueToElementState(HexBinary? value)
        {
            // A null value becomes null content, which marks the element as null instead of
            // storing empty text.
            return new ElementState(value is null ? null : value.Value.ToString());
        }

        protected override HexBinary? ElementToValue(ObjectElementWithContent content)
        {
            return content.Null ? default(HexBinary?) : new HexBinary(content.Content);
        }

        protected override List<Failure> ValidateDataType()
        {
            List<Failure> failures = new List<Failure>();
            StringProperty stringProp = Property;

            if (Value is { } hex && stringProp != null)
            {
                // Size counts bytes and each byte is two hex characters; a size of 4 allows 8
                // characters. A null size leaves length null and skips the check.
                int? length = stringProp.Size * 2;
                int value = hex.ToString().Length;
                if (length < value && length != null)
                {
                    Failure failure = new Failure("failure.size.exceeded", Severity.Error, State.Strings, this, stringProp.Size);
                    failure.AddSuggestions(new Suggestion("suggestion.hexbinary.size.truncate", State.Strings,
                        () => Value = new HexBinary(Value.ToString().Substring(0, stringProp.Size.Value * 2)),
                        stringProp.Size, Value.ToString().Substring(0, stringProp.Size.Value * 2)
                    ));
                    failures.Add(failure);
                }
            }

            return failures;
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom
            | PropertyHandlerTypes.Array | PropertyHandlerTypes.Date;

        #endregion
    }
}
