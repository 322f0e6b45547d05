/*
 * Binds a byte-valued property to an UnsignedByte element by converting between the number and the
 * element's text content. The generic integer base class decides when each conversion runs. The
 * default value is either 0 or is read from a class-side default element.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions;
using UnsignedByte = SolreTra.Tools.Garvevex.Objects.Elements.UnsignedByte;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class UnsignedBytePropertyHandler : GenericIntegerPropertyHandler<byte, UnsignedByte>
    {
        public UnsignedBytePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => 0, state)
        { }

        /// <summary>
        /// If the default element is not an UnsignedByte, so that As yields null, the default falls
        /// back to 0.
        /// </summary>
        public UnsignedBytePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.UnsignedByte>()?.Content.ToByte() ?? 0, state)
        { }

        /// <summary>
        /// The new element takes the container's element as its parent and gets its text state
        /// restored. It is stored into the slot only when a container exists; with a null container
        /// it is returned detached.
        /// </summary>
        protected override UnsignedByte CreateElement(IValueParent parentContainer, byte value)
        {
            var res = new UnsignedByte(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(res);
            if (parentContainer != null)
                parentContainer.Value = res;
            return res;
        }

        protected override ElementState ValueToElementState(byte value)
        {
            return new ElementState(value.AsString());
        }

        /// <summary>
        /// Content that does not parse as a byte throws instead of being replaced by a fallback
        /// value.
        /// </summary>
        protected override byte ElementToValue(ObjectElementWithContent content)
        {
            return content.Content.ToByte(ParseFailureHandlingOptions.ThrowException);
        }

        public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.UnsignedByte; } }
    }
}
