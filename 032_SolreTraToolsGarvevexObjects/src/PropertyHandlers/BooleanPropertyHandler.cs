using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers {

   /// <summary>
   ///    A the property handler for the <see cref="bool" /> property type.  This will handle creating and maintaining the
   ///    <see cref="Boolean" /> object element that represents the value of the property.
   /// </summary>
   public class BooleanPropertyHandler : GenericPropertyHandler<bool, Elements.Boolean, VoidProperty> {

      /// <param name="parentHandler">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ParentHandler" />.</param>
      /// <param name="property">This must be null.</param>
      /// <param name="indexer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.Indexer" />.</param>
      /// <param name="objectValue">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ValueContainer" />.</param>
      /// <param name="state">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.State" />.</param>
      public BooleanPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) :
            base(parentHandler, null, indexer, objectValue, _ => false, state) {
         // The property argument is checked only after the base constructor has run with null.
         property.ThrowOnNotNull(() => new ArgumentException("Argument property must be null.", nameof(property)));
      }

      /// <summary>
      /// The default comes from the class data; the property is not kept (a numeric handler passes its own).
      /// </summary>
      public BooleanPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state) :
            base(parentHandler, null, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.Boolean>()?.Content.ToBoolean() ?? false, state) {
      }


      protected override bool ElementToValue(ObjectElementWithContent content) {
         // The value is parsed through ToBoolean, whereas it is written as "1" or "0", so both
         // forms must be readable.
         return content.Content.ToBoolean();
      }

      protected override Elements.Boolean CreateElement(IValueParent parentContainer, bool value) {
         // As with the other handlers, a null parent gives an element that is returned without
         // being attached.
         var element = new Elements.Boolean(parentContainer?.AsObjectElement(), State);
         ValueToElementState(value).Restore(element);
         if (parentContainer != null) {
            parentContainer.Value = element;
         }

         return element;
      }

      protected override ElementState ValueToElementState(bool value) {
         // Booleans are stored as "1" or "0", not "true" or "false".
         return new ElementState(value ? "1" : "0");
      }

      protected override List<Validations.Failure> ValidateDataType() {
         // Any bool is valid, so the data-type check never reports a failure.
         return new List<Validations.Failure>();
      }


      /// <inheritdoc cref="IPropertyHandler.HandlerType" />
      public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.Boolean; } }

   }
}
