using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>Provides a handler for the PropertyType='OId'.</summary>
    public class OIdPropertyHandler : GenericPropertyHandler<Objects.OId, Elements.OId, VoidProperty>
    {
        #region CONSTRUCTORS

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">The parent property handler. Non-null if this handler describes a nested property.</param>
        /// <param name="property">The description of this property, taken from the class data..</param>
        /// <param name="indexer">The indexer that identifies this property.</param>
        /// <param name="objectValue">The value that contains this value.</param>
        /// <param name="defaultElementFunc">A function used to retrieve the element that defines the default value for this handler.</param>
        /// <param name="state"></param>
        public OIdPropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property,
            int indexer, IValueContainer objectValue, Func<int, Classes.Elements.IValue> defaultElementFunc, Global.State state) :
            base(parentHandler, null, indexer, objectValue, i => new Objects.OId(defaultElementFunc.Invoke(i).As<Classes.Elements.OId>()?.Content.ToUInt16() ?? 0), state)
        {
            // This handler has no class property. It passes null to the base and rejects a
            // non-null argument after construction.
            property.ThrowOnNotNull(() => new ArgumentException("Argument property must be null.", nameof(property)));
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">The parent property handler. Non-null if this handler describes a nested property.</param>
        /// <param name="property">The description of this property, taken from the class data..</param>
        /// <param name="indexer">The indexer that identifies this property.</param>
        /// <param name="objectValue">The value that contains this value.</param>
        /// <param name="state"></param>
        public OIdPropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property,
            int indexer, IValueContainer objectValue, Global.State state) :
            base(parentHandler, null, indexer, objectValue, _ => new Objects.OId(0), state)
        {
            // Same rule as the other constructor: the property argument must be null.
            property.ThrowOnNotNull(() => new ArgumentException("Argument property must be null.", nameof(property)));
        }

        #endregion CONSTRUCTORS

        #region IPropertyHandler IMPLEMENTATIONS

        protected override Elements.OId CreateElement(IValueParent parentContainer, Objects.OId value)
        {
            var ret = new Elements.OId(parentContainer?.AsObjectElement(), State);
            this.ValueToElementState(value).Restore(ret);

            if (parentContainer != null)
                parentContainer.Value = ret;

            return ret;
        }

        protected override ElementState ValueToElementState(Objects.OId value)
        {
            // The instance is written as text content. ElementToValue parses it back as ushort, so
            // values outside 0 to 65535 will not round-trip.
            return new ElementState(value.Instance.AsString());
        }

        protected override Objects.OId ElementToValue(ObjectElementWithContent content)
        {
            return new Objects.OId(content.Content.ToUInt16());
        }

        protected override List<Failure> ValidateDataType()
        {
            // An OId needs no data-type check, so an empty list is returned.
            return new List<Failure>(0);
        }

        #endregion IPropertyHandler IMPLEMENTATIONS

        #region OVERRIDE TYPE INFORMATION

        /// <summary>
        /// Gets the type identifier of this handler.
        /// </summary>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.OId;

        #endregion OVERRIDE TYPE INFORMATION
    }
}
