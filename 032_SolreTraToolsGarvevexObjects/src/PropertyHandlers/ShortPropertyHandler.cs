/*
 * Converts between a short value and its Short object element, whose content is text, building on
 * the shared integer handler base. Defaults are either 0 or taken from a class-side default
 * element through ToInt16. Writing creates an element, fills it through ValueToElementState and
 * attaches it to the parent container when one is given. Reading turns the element content back
 * into a short with ToInt16.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class ShortPropertyHandler : GenericIntegerPropertyHandler<short, Elements.Short>
    {
        public ShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) : base(parentHandler, property, indexer, objectValue, i => 0, state)
        {
        }

        /// <summary>
        /// When the class default for index i is not a Short element, As returns null and the
        /// null-conditional chain falls through to 0.
        /// </summary>
        public ShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.Short>()?.Content.ToInt16() ?? 0, state)
        {
        }

        protected override Elements.Short CreateElement(IValueParent parentContainer, short value)
        {
            // parentContainer may be null: the element is then built without a parent and returned
            // unattached.
            var e = new Elements.Short(parentContainer?.AsObjectElement(), State);

            // Content is set through the same state that ValueToElementState produces, so created
            // elements and saved states hold the same text form.
            this.ValueToElementState(value).Restore(e);

            if (parentContainer != null)
            {
                parentContainer.Value = e;
            }

            return e;
        }

        protected override ElementState ValueToElementState(short value)
        {
            // The stored text is whatever AsString gives for the value, and ElementToValue must be
            // able to read it back with ToInt16.
            return new ElementState(value.AsString());
        }

        protected override short ElementToValue(ObjectElementWithContent content)
        {
            return content.Content.ToInt16();
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Short;
    }
}
