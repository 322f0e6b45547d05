using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers {

   /// <summary>
   ///    A the property handler for the <see cref="Bits" /> property type.  This will handle creating and maintaining the
   ///    <see cref="Bits" /> object element that represents the value of the property.
   /// </summary>
   public partial class BitsPropertyHandler : GenericPropertyHandler<Bits, Elements.Bits, BitsProperty> {

      /// <param name="parentHandler">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ParentHandler" />.</param>
      /// <param name="property">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.Property" />.</param>
      /// <param name="indexer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.Indexer" />.</param>
      /// <param name="valueContainer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ValueContainer" />.</param>
      /// <param name="defaultElementFunc">
      ///    A function that will return the default for this property at the given index.  Do not pass
      ///    null.
      /// </param>
      /// <param name="state">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.State" />.</param>
      public BitsPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, Func<int, IValue> defaultElementFunc, State state) :
            base(
                  parentHandler, property, indexer, valueContainer, i => {
                     var e = defaultElementFunc(i).As<Classes.Elements.Bits>();
                     // With no default element, the value is all false and its length is the
                     // property's Size; when Size is null, the number of dictionary entries is
                     // used instead.
                     return e == null ? new Bits(new bool[((BitsProperty)property).Size ?? ((BitsProperty)property).Dictionary.Entries.Count]) : Bits.Parse(e.Content);
                  }, state) {
      }

      /// <param name="parentHandler">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ParentHandler" />.</param>
      /// <param name="property">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.Property" />.</param>
      /// <param name="indexer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.Indexer" />.</param>
      /// <param name="valueContainer">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.ValueContainer" />.</param>
      /// <param name="state">See <see cref="GenericPropertyHandler{TValue,TElement,TProperty}.State" />.</param>
      public BitsPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, State state) :
            base(parentHandler, property, indexer, valueContainer, _ => new Bits(new bool[((BitsProperty)property).Size ?? ((BitsProperty)property).Dictionary.Entries.Count]), state) {
      }


      public override ObjectElement GetElement(IValueParent optionalParentElement = null) {
         var element = base.GetElement(optionalParentElement);
         // The base element may be reused, so the "set" attribute is written again here to match
         // the current enum set.
         if (TryGetEnumSet(out var set)) {
            element.Attributes["set"] = set.AsString();
         }

         return element;
      }

      protected override Elements.Bits CreateElement(IValueParent parentContainer, Bits value) {
         var element = new Elements.Bits(parentContainer?.AsObjectElement(), State);
         ValueToElementState(value).Restore(element);
         if (parentContainer != null) {
            parentContainer.Value = element;
         }

         return element;
      }

      protected override Bits ElementToValue(ObjectElementWithContent content) {
         return Bits.Parse(content.Content);
      }

      protected override ElementState ValueToElementState(Bits value) {
         // The attribute is added only when the set can be resolved; a missing set leaves no "set"
         // attribute rather than throwing.
         var element = new ElementState(value.ToString());
         if (TryGetEnumSet(out var set)) {
            element.Attributes["set"] = set.AsString();
         }

         return element;
      }

      protected override List<Failure> ValidateDataType() {
         var failures = new List<Failure>();

         var bitProp = Property ?? throw new Exception("Missing expected bitProp element in class data.");
         // A null Size makes this comparison false, so a property without a size never fails this
         // check.
         if (bitProp.Size < Value.ToString().Length) {
            // The failure carries the allowed size, and the suggestion keeps the first Size bits;
            // for example, Size 4 and "101101" give "1011".
            var failure = new Failure("failure.size.exceeded", Severity.Error, State.Strings, this, bitProp.Size);

            // Suggestion is to truncate the bits to the size length.
            failure.AddSuggestions(
                  new Suggestion(
                        "suggestion.size.truncate",
                        State.Strings,
                        () => { Value = new Bits(Value.Take(bitProp.Size.Value)); },
                        bitProp.Size,
                        new Bits(Value.Take(bitProp.Size.Value)).ToString()
                  )
            );
            // The truncating action reads Value when it is invoked, not when the suggestion is
            // built.
            failures.Add(failure);
         }

         return failures;
      }


      /// <inheritdoc cref="IPropertyHandler.HandlerType" />
      public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.Bits; } }

      /// <summary>
      /// Gives the <see cref="EnumSet"/> if it can be determined, instead of throwing.
      /// </summary>
      public bool TryGetEnumSet(out EnumSet set) => EnumerationPropertyHandler.TryGetEnumSet(() => EnumSet, out set);

      /// <summary>
      ///    The <see cref="EnumSet" /> that the value of this property represents.
      /// </summary>
      public EnumSet EnumSet {
         get {
            var prop = Property;
            // Without a set property id, the set fixed on the class property is used; having
            // neither throws.
            if (prop.SetPropertyId == null) {
               if (prop.Set != null) {
                  return prop.Set.Value;
               }

               throw new Exception("Unable to determine the set.  The bitsProp has no setPropId and no set.");
            }

            // The code walks up from the value container to the nearest Object element, which
            // holds the property that selects the set.
            var obj = (ObjectElement)ValueContainer;
            while (obj != null && !(obj is Elements.Object)) {
               obj = obj.Parent;
            }

            if (obj == null) {
               throw new Exception("Unable to find a parent Object element.");
            }

            var objElement = obj as Elements.Object;
            // When the object lacks the set-selecting property, that property's default in the
            // owning object class is used, and then the fixed set.
            if (!objElement.Contains((int)prop.SetPropertyId.Value)) {
               ClassDataElement classElement = prop;
               while (classElement != null && !(classElement is Classes.Elements.ObjectClass)) {
                  classElement = classElement.Parent;
               }

               var p = (classElement as Classes.Elements.ObjectClass).GetProperties().Where(a => a.Id.HasValue && a.Id.Value == prop.SetPropertyId.Value).FirstOrDefault();
               if (p?.DefaultValue is Classes.Elements.Enum defEnum) {
                  // Enum content is narrowed to ushort before the cast to EnumSet, as for the
                  // identifier class.
                  return (EnumSet)(ushort)defEnum.Content.ToInt32();
               }

               if (prop.Set.HasValue) {
                  return prop.Set.Value;
               }

               throw new Exception("Unable to determine the set.  The bitsProp has no set.");
            }

            return (EnumSet)(ushort)(objElement[(int)prop.SetPropertyId.Value] as Elements.Enum).Content.ToInt32();
         }
      }

      /// <summary>
      ///    A array of texts indicating the text for the bits of this bits property.  The text is returned in storage order.
      /// </summary>
      public string[] BitTexts {
         get {
            var prop = Property;
            var enumSet = (int)EnumSet;
            TranslationSet set = null;
            // With no translation set, every bit falls back to the formatted "missing" string
            // built from the set and bit id.
            if (State.Translation != null && State.Translation.Contains(enumSet)) {
               set = State.Translation.GetSet(enumSet);
            }

            // The array is sized by the larger of Size and the dictionary entry count, and one
            // slot is filled per dictionary entry.
            var values = new string[Math.Max(prop.Size ?? 0, prop.Dictionary.Entries.Count)];
            var i = 0;
            prop.Dictionary.Entries.ForEach(
                  t => {
                     var id = (int)t.Id;
                     string text;
                     if (set != null && set.Contains(id)) {
                        text = set.Get(id);
                     }
                     else {
                        text = string.Format(CultureInfo.InvariantCulture, State.Strings.Get("missing"), enumSet, id);
                     }

                     // Texts follow dictionary entry order, which is the storage order of the
                     // bits.
                     values[i] = text;
                     i++;
                  });
            return values;
         }
      }

   }
}
