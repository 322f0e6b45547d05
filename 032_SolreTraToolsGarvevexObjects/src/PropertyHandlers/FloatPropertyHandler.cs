/*
 * Handles single-precision float properties, storing each value in a Float element whose content
 * is a round-trippable string and parsing that content back with ToFloat. Defaults come from the
 * supplied function's Float content, or 0 when it gives nothing or a non-Float element.
 */
using System;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class FloatPropertyHandler : GenericFloatingPropertyHandler<float, Elements.Float>
    {
        /// <summary>
        /// Seven significant digits, the precision a float carries, reported to the floating-point
        /// base handler.
        /// </summary>
        protected override int DigitsOfPrecision => 7;

        public FloatPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) : base(parentHandler, property, indexer, objectValue, new Func<int, float>((i) => 0), state)
        {
        }

        public FloatPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer, objectValue, new Func<int, float>((i) => defaultElementFunc(i).As<Classes.Elements.Float>()?.Content.ToFloat() ?? 0), state)
        {
        }

        /// <summary>
        /// Builds the element under the parent's object element, fills it from the value's state,
        /// and attaches it only when a parent container is given.
        /// </summary>
        protected override Elements.Float CreateElement(IValueParent parentContainer, float value)
        {
            var element = new Elements.Float(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(element);
            if (parentContainer != null)
                parentContainer.Value = element;
            return element;
        }

        protected override ElementState ValueToElementState(float value)
        {
            // A round-trippable string parses back to the same float, so storing and reloading
            // does not drift.
            return new ElementState(value.ToRoundtripableString());
        }

        protected override float ElementToValue(ObjectElementWithContent content)
        {
            return content.Content.ToFloat();
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Float;
    }
}
