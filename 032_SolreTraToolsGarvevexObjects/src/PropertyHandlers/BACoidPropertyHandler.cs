using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System.Collections.Generic;
using System;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers {

   /// <summary>
   ///    A the property handler for the <see cref="BACoid" /> property type.  This will handle creating and maintaining the
   ///    <see cref="BACoid" /> object element that represents the value of the property.
   /// </summary>
   public class BACoidPropertyHandler : GenericPropertyHandler<BACoid, Elements.BACoid, VoidProperty>, IReferenceProperty {

      /// <param name="parentHandler">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ParentHandler" />.</param>
      /// <param name="property">This must be null.</param>
      /// <param name="indexer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.Indexer" />.</param>
      /// <param name="valueContainer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ValueContainer" />.</param>
      /// <param name="defaultElementFunc">
      ///    A function that will return the default for this property at the given index.  Do not pass
      ///    null.
      /// </param>
      /// <param name="state">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.State" />.</param>
      public BACoidPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, Func<int, IValue> defaultElementFunc, State state) :
            base(
                  parentHandler, null, indexer, valueContainer, i => {
                     // The default element comes from the caller's function; if it is not a BacOId
                     // element, the fallback identifier of class 1023 and instance 0x3fffff is
                     // used instead.
                     var e = defaultElementFunc(i).As<BacOId>();
                     // The id attribute is narrowed to ushort before the cast to ClassSet, so only
                     // its low 16 bits survive; for example, 65537 becomes 1.
                     return e == null ? new BACoid(1023, 0x3fffff) : new BACoid((ClassSet)(ushort)e.Attributes[IdAttributeName].ToInt32(), e.Content.ToInt32());
                  }, state) {
         // The base constructor has already run with null, so a non-null property is rejected only
         // after base construction.
         property.ThrowOnNotNull(() => new ArgumentException("Argument property must be null.", nameof(property)));
      }

      /// <param name="parentHandler">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ParentHandler" />.</param>
      /// <param name="property">This must be null.</param>
      /// <param name="indexer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.Indexer" />.</param>
      /// <param name="valueContainer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ValueContainer" />.</param>
      /// <param name="state">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.State" />.</param>
      public BACoidPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, State state) :
            base(
                  parentHandler, null, indexer, valueContainer, _ => new BACoid(1023, 0x3fffff), state) {
         property.ThrowOnNotNull(() => new ArgumentException("Argument property must be null.", nameof(property)));
      }


      /// <summary>
      /// The identifier's class is kept as an "id" attribute with no namespace, and the instance
      /// number is kept as the element content.
      /// </summary>
      static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");


      protected override Elements.BACoid CreateElement(IValueParent parentContainer, BACoid value) {
         // A null parent gives an element with no parent, which is returned without being attached
         // anywhere.
         var element = new Elements.BACoid(parentContainer?.AsObjectElement(), State);
         ValueToElementState(value).Restore(element);
         if (parentContainer != null) {
            // The element is attached only after its state is restored, so the parent never holds
            // an element with no value.
            parentContainer.Value = element;
         }

         return element;
      }

      protected override BACoid ElementToValue(ObjectElementWithContent content) {
         // This reads back exactly the attribute and content that ValueToElementState writes;
         // change both together.
         return new BACoid(content.Attributes[IdAttributeName].ToInt32(), content.Content.ToInt32());
      }

      protected override ElementState ValueToElementState(BACoid value) {
         return new ElementState(
               value.Instance.AsString(),
               new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Id).AsString()));
      }

      protected override List<Validations.Failure> ValidateDataType() {
         return new List<Validations.Failure>(0);
      }

      public Reference GetReferenceValue() {
         return new BACoidReference(Value);
      }

      public void UpdateReference(Reference value) {
         if (value != null) {
            // A null reference resets the value to BACoid.Default rather than leaving the old
            // identifier in place.
            Value = value.AsBACoidReference().Value;
         }
         else {
            Value = BACoid.Default;
         }
      }


      /// <inheritdoc cref="IPropertyHandler.HandlerType" />
      public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.BACoid; } }


      /// <summary>
      /// The state is told about the identifier this handler referred to before the change, so the
      /// old reference can be released.
      /// </summary>
      protected override void NotifyReferenceChanged(BACoid previousValue) {
         var reference = new BACoidReference(previousValue);
         State.NotifyReferencePropertyHandlerValueChanged(this, reference);
      }

      protected internal override void Unregister() {
         // The base class unregisters first, and then the reference for the current value is
         // dropped from the state.
         base.Unregister();

         var reference = new BACoidReference(Value);
         State.UnregisterPropertyHandler(this, reference);
      }

   }
}
