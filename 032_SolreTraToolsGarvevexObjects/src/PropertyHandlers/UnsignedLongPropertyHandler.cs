/*
 * Binds a uint property to an UnsignedLong element, turning the number into the element's text
 * content and parsing the text back again. The inherited integer handler calls these conversions.
 * The default is 0u, or the content of a class-side UnsignedLong default element.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions;
using UnsignedLong = SolreTra.Tools.Garvevex.Objects.Elements.UnsignedLong;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class UnsignedLongPropertyHandler : GenericIntegerPropertyHandler<uint, UnsignedLong>
    {
        public UnsignedLongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => 0u, state)
        { }

        /// <summary>
        /// A default element of any other type, for which As yields null, makes the default 0u.
        /// </summary>
        public UnsignedLongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.UnsignedLong>()?.Content.ToUInt32() ?? 0u, state)
        { }

        /// <summary>
        /// When a container is given, it supplies the parent element and then receives the finished
        /// element in its slot. Otherwise the element exists only as the return value.
        /// </summary>
        protected override UnsignedLong CreateElement(IValueParent parentContainer, uint value)
        {
            var res = new UnsignedLong(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(res);
            if (parentContainer != null)
                parentContainer.Value = res;
            return res;
        }

        protected override ElementState ValueToElementState(uint value)
        {
            return new ElementState(value.AsString());
        }

        /// <summary>
        /// The parse throws on text that is not a valid uint, so bad content surfaces as an
        /// exception instead of a silent zero.
        /// </summary>
        protected override uint ElementToValue(ObjectElementWithContent content)
        {
            return content.Content.ToUInt32(ParseFailureHandlingOptions.ThrowException);
        }

        public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.UnsignedLong; } }
    }
}
