using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;
using System.Linq;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// Defines the <see cref="NullableBitsPropertyHandler" />
    /// </summary>
    /// <seealso cref="NullableGenericPropertyHandler{Bits?, Bits, BitsProperty}" />
    public class NullableBitsPropertyHandler : NullableGenericPropertyHandler<Bits?, Garvevex.Objects.Elements.Bits, BitsProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NullableBitsPropertyHandler"/> class.
        /// </summary>
        /// <param name="parentHandler">The parentHandler<see cref="PropertyHandler"/></param>
        /// <param name="property">The property<see cref="IProperty"/></param>
        /// <param name="indexer">The indexer<see cref="int"/></param>
        /// <param name="objectValue">The objectValue<see cref="IValueContainer"/></param>
        /// <param name="defaultElementFunc">The defaultElementFunc<see cref="Func{int, IValue}"/></param>
        /// <param name="state">The state<see cref="Global.State"/></param>
        public NullableBitsPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, Func<int, IValue> defaultElementFunc, Global.State state) : base(parentHandler,
            property, indexer, objectValue,
            i => defaultElementFunc(i).As<Garvevex.Classes.Elements.Bits>() is Garvevex.Classes.Elements.Bits b ? (Bits?)Bits.Parse(b.Content) : null,
            state)
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableBitsPropertyHandler"/> class.
        /// </summary>
        /// <param name="parentHandler">The parentHandler<see cref="PropertyHandler"/></param>
        /// <param name="property">The property<see cref="IProperty"/></param>
        /// <param name="indexer">The indexer<see cref="int"/></param>
        /// <param name="objectValue">The objectValue<see cref="IValueContainer"/></param>
        /// <param name="state">The state<see cref="Global.State"/></param>
        public NullableBitsPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, Global.State state) : base(parentHandler, property, indexer, objectValue, _ => null, state)
        {

        }

        /// <summary>
        /// The GetElement
        /// </summary>
        /// <param name="optionalParentElement">The optionalParentElement<see cref="IValueParent"/></param>
        /// <returns>The <see cref="ObjectElement"/></returns>
        public override ObjectElement GetElement(IValueParent optionalParentElement = null)
        {
            // The base builds the element; the set attribute is added here so the stored element
            // records which enum set names its bits.
            var element = base.GetElement(optionalParentElement);

            // TryGetEnumSet is used rather than EnumSet so a property with no resolvable set
            // leaves the attribute off instead of throwing.
            if (TryGetEnumSet(out var enumSet))
            {
                element.Attributes["set"] = enumSet.AsString();
            }

            return element;
        }

        /// <summary>
        /// The CreateElement
        /// </summary>
        /// <param name="parentContainer">The parentContainer<see cref="IValueParent"/></param>
        /// <param name="value">The value<see cref="Bits?"/></param>
        /// <returns>The <see cref="Garvevex.Objects.Elements.Bits"/></returns>
        protected override Garvevex.Objects.Elements.Bits CreateElement(IValueParent parentContainer, Bits? value)
        {
            // The element is attached to the parent's object element when one is given; with a
            // null parent it is created detached.
            var e = new Garvevex.Objects.Elements.Bits(parentContainer?.AsObjectElement(), State);
            // Content and attributes come from the same state ValueToElementState builds, so a
            // created element matches what a later save would write.
            ValueToElementState(value).Restore(e);
            if (parentContainer != null)
            {
                // Assigning the parent's value is what links the new element into the tree;
                // without it the element would be orphaned.
                parentContainer.Value = e;
            }

            return e;
        }

        /// <summary>
        /// The ValueToElementState
        /// </summary>
        /// <param name="value">The value<see cref="Bits?"/></param>
        /// <returns>The <see cref="ElementState"/></returns>
        protected override ElementState ValueToElementState(Bits? value)
        {
            // A null value yields null content, which the element stores as empty; a non-null
            // value is stored as its string form.
            var state = new ElementState(value?.ToString());

            // The set attribute is written only for a non-null value, so an empty property carries
            // no set.
            if (value != null && TryGetEnumSet(out var enumSet))
            {
                state.Attributes["set"] = enumSet.AsString();
            }


            return state;
        }

        /// <summary>
        /// The ElementToValue
        /// </summary>
        /// <param name="content">The content<see cref="ObjectElementWithContent"/></param>
        /// <returns>The <see cref="Bits?"/></returns>
        protected override Bits? ElementToValue(ObjectElementWithContent content)
            => content.Null ? (Bits?)null : Bits.Parse(content.Content);

        /// <summary>
        /// The ValidateDataType
        /// </summary>
        /// <returns>The list of <see cref="Failure"/>.</returns>
        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();
            var bitProp = Property;

            if (bitProp == null)
            {
                // Validation cannot proceed without the class data's bits definition, so a
                // mismatched property type is treated as fatal.
                throw new Exception("Missing expected bitProp element in class data.");
            }

            if (bitProp != null)
            {
                // Size counts bits; the string form has one character per bit, so a size of 4 with
                // "101101" (length 6) fails.
                if (Value != null && bitProp.Size != null && bitProp.Size < Value.ToString().Length)
                {
                    var f = new Failure("failure.size.exceeded", Severity.Error, State.Strings, this, bitProp.Size);
                    // The suggestion keeps the first Size bits, so "101101" with size 4 becomes
                    // "1011".
                    f.AddSuggestions(new Suggestion("suggestion.size.truncate", State.Strings, () => Value = new Bits(Value.Value.Take(bitProp.Size.Value)), bitProp.Size, new Bits(Value.Value.Take(bitProp.Size.Value)).ToString()));
                    failures.Add(f);
                }
            }

            return failures;
        }


        /// <summary>
        /// Gives the <see cref="EnumSet"/> if it can be determined, instead of throwing.
        /// </summary>
        public bool TryGetEnumSet(out EnumSet set) => EnumerationPropertyHandler.TryGetEnumSet(() => EnumSet, out set);

        /// <summary>
        /// Gets the enumSet
        /// </summary>
        public EnumSet EnumSet
        {
            get
            {
                var prop = Property;

                // Without a set property id the set must be fixed in class data; having neither is
                // an error.
                if (!prop.SetPropertyId.HasValue)
                {
                    // set should be null, and has set value
                    if (prop.Set.HasValue)
                    {
                        return prop.Set.Value;
                    }
                    else
                    {
                        throw new Exception("Unable to determine the set.  The bitsProp has no setPropId and no set.");
                    }
                }
                else
                {
                    // Find the parent object element.  This object is self-contained and can find the exact 
                    // property it needs all of the way down to the enum itself.  Note that, for best performance,
                    // you shouldn't handle a Bits prop outside of the context of an object, otherwise this is an
                    // O(n^2) operation.
                    ObjectElement objectElement = ValueContainer as ObjectElement;

                    // Climb from the value's container to the enclosing Object, since the set is
                    // named by another property of that object.
                    while (objectElement != null && !(objectElement is Garvevex.Objects.Elements.Object))
                    {
                        objectElement = objectElement.Parent;
                    }

                    if (objectElement == null)
                    {
                        throw new Exception("Unable to find a parent Object element.");
                    }

                    // Next, get the object itself
                    var obj = objectElement as Garvevex.Objects.Elements.Object;

                    // When the object lacks the set property, its default is looked up on the
                    // owning class instead.
                    if (!obj.Contains(prop.SetPropertyId.Value))
                    {
                        // This isn't an MVP item.  This means the value hasn't been set
                        // yet, so I need to get the default value.  I do this by looking
                        // up generically by going back up to the class data.
                        ClassDataElement element = prop;

                        // The class data tree is walked upward to the ObjectClass that lists every
                        // property with its default.
                        while (element != null && !(element is ObjectClass))
                        {
                            element = element.Parent;
                        }

                        var classProp = (element as ObjectClass).GetProperties().Where(p => p.Id.HasValue && p.Id.Value == prop.SetPropertyId.Value).FirstOrDefault();

                        if (classProp != null)
                        {
                            var set = classProp.DefaultValue as Garvevex.Classes.Elements.Enum;

                            if (set != null)
                            {
                                // The default enum's content is a number; it is read as an int and
                                // narrowed to ushort to form the EnumSet.
                                return (EnumSet)(ushort)(set as Garvevex.Classes.Elements.ClassDataElementWithContent).Content.ToInt32();
                            }
                        }

                        // With no usable class default, the property's own fixed set is the
                        // fallback.
                        if (prop.Set.HasValue)
                        {
                            return prop.Set.Value;
                        }
                        else
                        {
                            throw new Exception("Unable to determine the set.  The bitsProp has no set.");
                        }
                    }
                    else
                    {
                        // The object holds the set property, so its current enum value picks the
                        // set.
                        return (EnumSet)(ushort)(obj[prop.SetPropertyId.Value] as Garvevex.Objects.Elements.Enum).Content.ToInt32();
                    }
                }
            }
        }


        /// <summary>
        /// Gets the bitTexts
        /// </summary>
        public string[] BitTexts
        {
            get
            {
                // No value means no labels are produced.
                if (Value == null)
                {
                    return null;
                }

                var prop = Property;
                // Reading EnumSet here throws if the set cannot be found.
                var enumSet = (int)EnumSet;
                Translations.TranslationSet set = null;

                // Translations are optional; if the set is absent, every bit falls back to the
                // "missing" text.
                if (State.Translation != null && State.Translation.Contains(enumSet))
                {
                    set = State.Translation.GetSet(enumSet);
                }

                // The array is sized by the larger of Size and the dictionary entry count, and one
                // slot is filled per dictionary entry.
                var values = new string[Math.Max(prop.Size ?? 0, prop.Dictionary.Entries.Count)];
                int i = 0;
                prop.Dictionary.Entries.ForEach(t =>
                {
                    int id = t.Id.Value;

                    // Each label is the translated text for the entry id, or the "missing" format
                    // filled with set number and id.
                    values[i] = ((set != null && set.Contains(id)) ? set.Get(id)
                        : string.Format(System.Globalization.CultureInfo.InvariantCulture, State.Strings.Get("missing"), enumSet, id));
                    i++;
                });
                return values;
            }
        }

        /// <summary>
        /// Gets the <see cref="PropertyHandlerTypes"/>
        /// </summary>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Custom | PropertyHandlerTypes.Date | PropertyHandlerTypes.UnsignedShort | PropertyHandlerTypes.Nullable;
    }
}
