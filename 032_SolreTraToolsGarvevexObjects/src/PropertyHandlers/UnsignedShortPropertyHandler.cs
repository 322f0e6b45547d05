/*
 * Connects a ushort property to an UnsignedShort element, storing the value as text and parsing it
 * back through the shared integer handler base. The default value is (ushort)0, or it comes from a
 * default element of the matching UnsignedShort class type.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions;
using UnsignedShort = SolreTra.Tools.Garvevex.Objects.Elements.UnsignedShort;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class UnsignedShortPropertyHandler : GenericIntegerPropertyHandler<ushort, UnsignedShort>
    {
        public UnsignedShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => (ushort)0, state)
        { }

        /// <summary>
        /// When the default element cannot be viewed as an UnsignedShort and As gives null, the
        /// fallback default is 0.
        /// </summary>
        public UnsignedShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.UnsignedShort>()?.Content.ToUInt16() ?? 0, state)
        { }

        /// <summary>
        /// The state is restored into the new element before it is placed in the container's slot,
        /// so the slot never receives an element without content. A null container leaves the
        /// element unattached.
        /// </summary>
        protected override UnsignedShort CreateElement(IValueParent parentContainer, ushort value)
        {
            var res = new UnsignedShort(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(res);
            if (parentContainer != null)
                parentContainer.Value = res;
            return res;
        }

        protected override ElementState ValueToElementState(ushort value)
        {
            return new ElementState(value.AsString());
        }

        /// <summary>
        /// Uses the throwing parse option, so text that is not a valid ushort raises an exception.
        /// </summary>
        protected override ushort ElementToValue(ObjectElementWithContent content)
        {
            return content.Content.ToUInt16(ParseFailureHandlingOptions.ThrowException);
        }

        public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.UnsignedShort; } }
    }
}
