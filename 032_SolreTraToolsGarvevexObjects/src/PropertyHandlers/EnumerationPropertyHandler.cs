/*
 * Manages one enumeration value held in an object's value container: it converts between the
 * numeric member and an Enum element and stamps a "set" attribute naming the translation set the
 * member belongs to. The EnumSet getter resolves that set in order. It first asks a state-supplied
 * callback built from the chain of parent handlers when there is no property. Next it reads the
 * property's SetPropertyId from the enclosing Object element, falling back to the class default.
 * Last it uses the property's fixed Set. TryGetEnumSet turns the getter's exceptions into false,
 * so element creation, validation and SetValue proceed without a set; the EnumSetRequiresUpdate
 * flag records a miss that the constructor retries once the callback is assigned.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;
using Object = System.Object;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{

    public class EnumerationPropertyHandler : GenericPropertyHandler<Enum, Elements.Enum, EnumerationProperty>
    {
        /// <summary>
        /// Built by State.EnumSetFuncCallback from the handler chain; EnumSet consults it only when
        /// Property is null, and a null result falls through to the property-based rules.
        /// </summary>
        private Func<PropertyHandler, int?> EnumSetCallback { get; set; }
        /// <summary>
        /// Set by ValueToElementState when the set could not be resolved; read only in the
        /// constructor.
        /// </summary>
        private bool EnumSetRequiresUpdate{ get; set;}

        /// <summary>The constructor.</summary>
        /// <param name="parentHandler">    The parent handler.</param>
        /// <param name="property">         The property.</param>
        /// <param name="indexer">          The indexer.</param>
        /// <param name="objectValue">      The object value.</param>
        /// <param name="state">            (Immutable) the state.</param>
        public EnumerationPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) : this(parentHandler, property, indexer, objectValue, _ => null, state)
        {
        }

        /// <summary>
        /// The default element is read as an Enum whose content is parsed as UInt16, so a null
        /// default or a non-Enum element gives member 0. Because the property is cast with "as", a
        /// non-EnumerationProperty leaves Property null, which sends EnumSet to the callback.
        /// </summary>
        public EnumerationPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property as EnumerationProperty, indexer, objectValue, new Func<int, Enum>((i) => new Enum(defaultElementFunc(i).As<Classes.Elements.Enum>()?.Content.ToUInt16() ?? 0)), state)
        {
            //Used to grab the enum set of a parent
            var root = parentHandler;
            // link stays at this handler while linkhead advances to each appended ancestor, so the
            // callback receives the whole chain from this handler up to the root.
            var link = new PropertyHandlerChain(this);
            var linkhead = link;
            while (root != null)
            {
                linkhead = linkhead.ChainParent(root);
                root = root.ParentHandler;
            }

            // Assigned after the base constructor has run, so any set lookup made during base
            // construction could not use the callback.
            EnumSetCallback = state.EnumSetFuncCallback(link);

            EnumSet set;
            // Rewrites the stored element's set attribute only when an earlier lookup failed, an
            // element exists at Indexer, and the set can now be resolved.
            if(EnumSetRequiresUpdate && ValueContainer.Contains(Indexer) && TryGetEnumSet(out set))
            {
                ((ObjectElement)ValueContainer[Indexer]).Attributes["set"] = set.AsString();
            }
        }

        public override ObjectElement GetElement(IValueParent optionalParentElement = null)
        {
            // The set attribute is added only when resolvable; otherwise the base element is
            // returned as is.
            var baseElement = base.GetElement(optionalParentElement);

            EnumSet set;
            if(TryGetEnumSet(out set))
            {
                baseElement.Attributes["set"] = set.AsString();
            }

            return baseElement;
        }

        /// <summary>Creates an element.</summary>
        /// <param name="parentContainer">  The parent container.</param>
        /// <param name="value">            The value.</param>
        /// <returns>The new element.</returns>
        protected override Elements.Enum CreateElement(IValueParent parentContainer, Enum value)
        {
            var element = new Elements.Enum(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(element);
            if(parentContainer != null)
                parentContainer.Value = element;
            return element;
        }

        /// <summary>Value to element state.</summary>
        /// <param name="value">The value.</param>
        /// <returns>Value as an ElementState.</returns>
        protected override ElementState ValueToElementState(Enum value)
        {
            // The member is written with the invariant culture, so member 3 becomes content "3"
            // whatever the current locale.
            var elementstate = new ElementState(value.Member.ToString(CultureInfo.InvariantCulture));

            //Set EnumSet attribute

            EnumSet set;
            if(TryGetEnumSet(out set))
            {
                elementstate.Attributes["set"] = set.AsString();
            }
            else
            {
                //There are occasions where we don't have the parent object available for upward reference
                //That'll cause us to store an element until then.  
                EnumSetRequiresUpdate = true;
            }

            return elementstate;
        }

        /// <summary>Element to value.</summary>
        /// <param name="content">The enum element to convert to a value.</param>
        /// <returns>Element value as an Enum.</returns>
        protected override Enum ElementToValue(ObjectElementWithContent content)
        {
            // Content is parsed as UInt16, matching the range the constructor's default conversion
            // uses.
            return new Enum(content.Content.ToUInt16());
        }

        /// <summary>
        /// Reports an error when the resolved set is missing from State.Translation, except for the
        /// value ushort.MaxValue (65535), which is accepted. If the set exists and the property's
        /// parent has the number-of-states category, the parent object's NumberOfStates must not
        /// exceed the set size; for example, 5 states against a set of size 4 adds a failure. An
        /// unresolvable set adds no failure.
        /// </summary>
        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();

            var prop = Property;
            var parent = GetParentObject();

            var sizeprop = EnumSize;

            EnumSet set; 
            if (TryGetEnumSet(out set))
            {
                if (!State.Translation.Contains((int) set) && (int)set != ushort.MaxValue)
                {
                    var failure = new Failure("failure.enum.set.does.not.exist", Severity.Error, State.Strings, this, set);
                    failures.Add(failure);
                }
                else
                {
                    string category;

                    if (prop != null && prop.Parent.Attributes.TryGetValue("category", out category) && category == AttributeCategorySet.NumberOfStates.AsString())
                    {
                        // Read as dynamic so the comparison with the set size is bound at run time
                        // to whatever numeric type the property value holds.
                        dynamic categoryProperty = parent.Properties[AttributeSet.NumberOfStates].Value;
                        if (categoryProperty != null && State.Translation.Contains((int)set) && categoryProperty > State.Translation.GetSet((int)set).Size)
                        {
                            var failure = new Failure("failure.enum.set.size.less.than.state.size", Severity.Error, State.Strings, this, State.Translation.GetSet((int)set).Size, categoryProperty);
                            failures.Add(failure);
                        }
                    }
                }
            }

            return failures;
        }

        /// <summary>
        /// The type of this handler.
        /// </summary>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Enum;

        /// <summary>
        /// Indicates if the Translation Set is known or not.
        /// </summary>
        public bool HasEnumSet
        {
            get
            {
                EnumSet temp;
                return TryGetEnumSet(out temp);
            }
        }

        /// <summary>
        /// Gives the <see cref="EnumSet"/> if it can be determined, instead of throwing.
        /// </summary>
        public bool TryGetEnumSet(out EnumSet set) => TryGetEnumSet(() => EnumSet, out set);

        /// <summary>
        /// Gives the set that <paramref name="enumSet"/> reads if it can be determined, instead of throwing.
        /// </summary>
        internal static bool TryGetEnumSet(Func<EnumSet> enumSet, out EnumSet set)
        {
            // Any exception from the getter becomes false with the default EnumSet in set, so
            // callers must check the result before using it.
            try
            {
                set = enumSet();
                return true;
            }
            catch (Exception)
            {
                set = default(EnumSet);
                return false;
            }
        }

        /// <summary>Gets the enum set.</summary>
        /// <value>Set the enumeration belongs to.</value>
        public EnumSet EnumSet
        {
            get
            {
                var prop = Property;

                // The callback path runs only when there is no enumeration property.
                if (prop == null && EnumSetCallback != null)
                {
                    var result = EnumSetCallback(this);
                    if (result.HasValue)
                        return (EnumSet) result.Value;
                }

                if(prop == null)
                    throw new Exception("Unable to determine the set.  There is no enumProp.");

                // Without a SetPropertyId the set is fixed on the property itself.
                if (!prop.SetPropertyId.HasValue)
                {
                    if(prop.Set.HasValue)
                        return prop.Set.Value;
                    throw new Exception("Unable to determine the set.  The enumProp has no setPropId and no set.");
                }

                // Walks up Parent links from the value container to the nearest Object element,
                // the object that owns the sibling set property.
                var arrItem = (ObjectElement)ValueContainer;
                while (arrItem != null && !(arrItem is Elements.Object)) arrItem = arrItem.Parent;

                if (arrItem == null)
                    throw new Exception("Unable to find a parent Object element.");

                var obj = arrItem as Elements.Object;
                if (!obj.Contains(prop.SetPropertyId.Value))
                {
                    // The set property is absent from the object, so the code climbs the class
                    // tree to the ObjectClass and uses the Enum default of the property whose Id
                    // equals SetPropertyId, then falls back to the fixed Set.
                    ClassDataElement curr = prop;
                    while (curr != null && !(curr is ObjectClass)) curr = curr.Parent;
                    var propToSearch = ((ObjectClass) curr).GetProperties().Where((p) => p.Id.HasValue && p.Id.Value == prop.SetPropertyId.Value).FirstOrDefault();
                    if (propToSearch != null)
                    {
                        var def = propToSearch.DefaultValue as Classes.Elements.Enum;
                        if (def != null)
                        {
                            return (EnumSet)def.Content.ToInt32();
                        }
                    }

                    if (prop.Set.HasValue)
                        return prop.Set.Value;
                    throw new Exception("Unable to determine the set.  The enumProp has no set.");
                }

                // The sibling property's Enum content is the set number, read as Int32.
                var enu = obj[prop.SetPropertyId.Value] as Elements.Enum;
                return (EnumSet)enu.Content.ToInt32();
            }
        }

        /// <summary>Gets the size of the enum.</summary>
        /// <value>Size of the enum.</value>
        public int? EnumSize
        {
            // Follows the same lookup as EnumSet using SizePropertyId and an UnsignedShort
            // sibling. It returns null when there is no property, or when no size is found
            // anywhere.
            get
            {
                var prop = Property;

                if (prop == null)
                    return default(int?);

                //if no size property is specified use the size of the property
                if(!prop.SizePropertyId.HasValue)
                    return prop.Size == null ? default(int?) : prop.Size.Value;

                // Unlike EnumSet, a missing parent Object throws here without a try wrapper.
                var arrItem = (ObjectElement)ValueContainer;
                while (arrItem != null && !(arrItem is Elements.Object)) arrItem = arrItem.Parent;

                if (arrItem == null)
                    throw new Exception("Unable to find a parent Object element.");

                var obj = arrItem as Elements.Object;
                if (!obj.Contains(prop.SizePropertyId.Value))
                {
                    ClassDataElement curr = prop;
                    while (curr != null && !(curr is ObjectClass)) curr = curr.Parent;
                    var propToSearch = ((ObjectClass)curr).GetProperties().Where((p) => p.Id.HasValue && p.Id.Value == prop.SizePropertyId.Value).FirstOrDefault();
                    if (propToSearch != null)
                    {
                        var def = propToSearch.DefaultValue as Classes.Elements.UnsignedShort;
                        if (def != null)
                        {
                            //if element not present in device revert to original value
                            return def.Content.ToInt32();
                        }
                    }
                    return prop.Size == null ? default(int?) : prop.Size.Value;
                }

                var u = obj[prop.SizePropertyId.Value] as Elements.UnsignedShort;
                return u.Content.ToInt32();
            }
        }

        /// <summary>The value.</summary>
        public Enum Value { get => Get(); set => SetValue(value); }

        /// <summary>
        /// The dynamic cast selects the Set overload by the value's run-time type. The set
        /// attribute is then refreshed, and any failure to resolve the set is swallowed, leaving
        /// the attribute unchanged.
        /// </summary>
        protected override void SetValue(object value)
        {
            Set((dynamic) value);

            //Check to try and resolve an ElementState change from the root.
            try
            {
                var strInt = ((int) this.EnumSet).AsString();
                if(strInt != null && ValueContainer.Contains(Indexer))
                    ((Elements.Enum) ValueContainer[Indexer]).Attributes["set"] = strInt;
            }
            catch
            {
            }
        }

        /// <summary>
        /// The Translation associated with the value of this Handler
        /// </summary>
        public string Text 
        {
            // Uses the EnumSet getter directly, so an unresolvable set throws here rather than
            // falling back.
            get
            {
                int set = (int)EnumSet;
                int value = Value.Member;

                if (State.Translation != null && State.Translation.Contains(set))
                {
                    var translationSet = State.Translation.GetSet(set);
                    if (translationSet.Contains(value))
                    {
                        return translationSet.Get(value);
                    }
                }

                // Falls back to the "missing" string formatted with the set and member as
                // arguments 0 and 1.
                return string.Format(CultureInfo.InvariantCulture, State.Strings.Get("missing"), set, value);
            }
        }
    }
}
