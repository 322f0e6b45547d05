using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// Defines the <see cref="NullableBooleanPropertyHandler" />
    /// </summary>
    /// <seealso cref="NullableGenericPropertyHandler{bool?, Boolean, VoidProperty}" />
    public class NullableBooleanPropertyHandler : NullableGenericPropertyHandler<bool?, Garvevex.Objects.Elements.Boolean, VoidProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NullableBooleanPropertyHandler"/> class.
        /// </summary>
        /// <param name="parentHandler">The parentHandler<see cref="PropertyHandler"/></param>
        /// <param name="property">The property<see cref="IProperty"/></param>
        /// <param name="indexer">The indexer<see cref="int"/></param>
        /// <param name="objectValue">The objectValue<see cref="IValueContainer"/></param>
        /// <param name="state">The state<see cref="Global.State"/></param>
        public NullableBooleanPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Global.State state) :
            base(parentHandler, null, indexer, objectValue, _ => null, state)
            => property.ThrowOnNotNull(() => new System.ArgumentException("Argument property must be null.", nameof(property)));

        public NullableBooleanPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, Global.State state) :
            base(parentHandler, null, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.Boolean>() is { } element ? element.Content.ToBoolean() : default(bool?), state)
        {
        }

        /// <summary>
        /// The CreateElement
        /// </summary>
        /// <param name="parentContainer">The parentContainer<see cref="IValueParent"/></param>
        /// <param name="value">The value<see cref="bool?"/></param>
        /// <returns>The <see cref="Garvevex.Objects.Elements.Boolean"/></returns>
        protected override Garvevex.Objects.Elements.Boolean CreateElement(IValueParent parentContainer, bool? value)
        {
            // As with bits, a null parent yields a detached element.
            var e = new Garvevex.Objects.Elements.Boolean(parentContainer?.AsObjectElement(), State);
            // The same state as saving is applied so content uses the "1"/"0" encoding.
            ValueToElementState(value).Restore(e);
            if (parentContainer != null)
            {
                // This assignment is what places the new element in the parent container.
                parentContainer.Value = e;
            }

            return e;
        }

        /// <summary>
        /// The ValueToElementState
        /// </summary>
        /// <param name="value">The value<see cref="bool?"/></param>
        /// <returns>The <see cref="ElementState"/></returns>
        protected override ElementState ValueToElementState(bool? value)
            => new ElementState(value == null ? null : value.Value ? "1" : "0");

        /// <summary>
        /// The ElementToValue
        /// </summary>
        /// <param name="content">The content<see cref="ObjectElementWithContent"/></param>
        /// <returns>The <see cref="bool?"/></returns>
        protected override bool? ElementToValue(ObjectElementWithContent content) => content.Null ? (bool?)null : content.Content.ToBoolean(false);

        /// <summary>
        /// The ValidateDataType
        /// </summary>
        /// <returns>The list of <see cref="Failure"/>.</returns>
        protected override List<Failure> ValidateDataType() => new List<Failure>();

        /// <summary>
        /// Gets the <see cref="PropertyHandlerTypes"/>
        /// </summary>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Custom | PropertyHandlerTypes.Array | PropertyHandlerTypes.Nullable;
    }
}
