/*
 * Presents one numeric property slot as whichever of nine typed handlers (unsigned byte, unsigned
 * short, short, unsigned long, long, boolean, enum, float, double) fits the element stored at
 * Indexer in ValueContainer, or, when nothing is stored there, the type of the default element.
 * The constructor builds all nine sub-handlers by reflection. They share this handler's container,
 * index and state, and each gets a default function that only yields the parent default when its
 * type matches that handler. Reads, element reads and typed writes are routed through four static
 * lookup tables keyed by sub-handler type, stored element type, CLR value type or element name.
 * Null values and None or untyped Numeric elements are treated as nil instead, and SetToNil writes
 * them as undoable steps on State.UndoRedo.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;
using Boolean = SolreTra.Tools.Garvevex.Classes.Elements.Boolean;
using Double = SolreTra.Tools.Garvevex.Classes.Elements.Double;
using Enum = SolreTra.Tools.Garvevex.Classes.Elements.Enum;
using Float = SolreTra.Tools.Garvevex.Classes.Elements.Float;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;
using Long = SolreTra.Tools.Garvevex.Classes.Elements.Long;
using None = SolreTra.Tools.Garvevex.Classes.Elements.None;
using Numeric = SolreTra.Tools.Garvevex.Classes.Elements.Numeric;
using NumericProperty = SolreTra.Tools.Garvevex.Classes.Elements.NumericProperty;
using Short = SolreTra.Tools.Garvevex.Classes.Elements.Short;
using UnsignedByte = SolreTra.Tools.Garvevex.Classes.Elements.UnsignedByte;
using UnsignedLong = SolreTra.Tools.Garvevex.Classes.Elements.UnsignedLong;
using UnsignedShort = SolreTra.Tools.Garvevex.Classes.Elements.UnsignedShort;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// Numeric Property Handler.
    /// </summary>
    /// <seealso cref="PropertyHandlerWithClassData{T}" />
    public class NumericPropertyHandler : PropertyHandlerWithClassData<NumericProperty>
    {
        /// <summary>
        /// The handlers
        /// </summary>
        private readonly Dictionary<Type, PropertyHandler> handlers = new Dictionary<Type, PropertyHandler>();

        /// <summary>
        /// Initializes a new instance of the <see cref="NumericPropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="propertyId">The property identifier.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="state">The state.</param>
        public NumericPropertyHandler(PropertyHandler parentHandler, IProperty property, int propertyId, IValueContainer objectValue, State state) : this(parentHandler, property, propertyId, objectValue, (idx) => new UnsignedLong(out _, "0"), state)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="NumericPropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="indexer">The indexer.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="defaultElementFunc">The default element function.</param>
        /// <param name="state">The state.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        public NumericPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state) : base(parentHandler)
        {
            // The state, index and container must be set before any sub-handler is created,
            // because CreateHandlerInstance passes these same values to every sub-handler's
            // constructor. Assigning Indexer here touches no sub-handlers, since the dictionary is
            // still empty.
            State = state;

            Indexer = indexer;
            ValueContainer = objectValue;

#pragma warning disable CA1062 // Validate arguments of public methods
            // Checked before the wrapper below captures it, so a null function fails at
            // construction rather than on the first default lookup.
            ExceptionHandlingExtensions.ThrowOnNullArgument(defaultElementFunc, nameof(defaultElementFunc));
#pragma warning restore CA1062 // Validate arguments of public methods

            // Set the default function to default to unsigned long
            DefaultElementFunc = (idx) =>
            {
                // A null from the caller's function falls back to an unsigned long of "0", so
                // DefaultElementFunc and DefaultValue never yield null through this wrapper.
                IValue element = defaultElementFunc(idx);
                if (element == null)
                {
                    return new UnsignedLong(out _, "0");
                }

                return element;
            };

            // The default for the constructor's own index decides which sub-handler is built
            // first. None and untyped Numeric defaults pick none, and then all nine are built in
            // table order.
            IValue initialDefaultElement = DefaultElementFunc(indexer);
            Type initialType = null;
            if (initialDefaultElement != null && initialDefaultElement.IsNot<None>() && (initialDefaultElement.IsNot<Numeric>()))
            {
                // Reverse lookup from the default's runtime class type to its handler type; for
                // example, a Float default gives FloatPropertyHandler. First throws
                // InvalidOperationException when the default's type is not one of the nine values
                // in the table.
                initialType = handlersToClassDataTypes.First((kvp) => kvp.Value == initialDefaultElement.GetType()).Key;
                CreateHandlerInstance(initialType, property);
            }

            // Builds the remaining handlers. Skipping initialType means each of the nine handler
            // types is constructed exactly once, and each entry in handlers is keyed by its class
            // data type.
            foreach (Type handler in handlersToClassDataTypes.Keys)
            {
                if (handler == initialType)
                {
                    continue;
                }

                CreateHandlerInstance(handler, property);
            }
        }

        /// <summary>
        /// Gets the type of the handler.
        /// </summary>
        /// <value>The type of the handler.</value>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Numeric;

        /// <summary>
        /// Gets the numeric type of the handler.
        /// </summary>
        /// <value>The type of the numeric handler.</value>
        public PropertyHandlerTypes NumericHandlerType => CurrentHandler?.HandlerType ?? PropertyHandlerTypes.Numeric;

        /// <summary>
        /// Maps each typed sub-handler to the class data element it handles. Its values are the
        /// keys of the handlers dictionary, and its keys drive which sub-handlers the constructor
        /// builds.
        /// </summary>
        private static readonly Dictionary<Type, Type> handlersToClassDataTypes = new Dictionary<Type, Type>
        {
            { typeof(UnsignedBytePropertyHandler), typeof(UnsignedByte) },
            { typeof(UnsignedShortPropertyHandler), typeof(UnsignedShort) },
            { typeof(ShortPropertyHandler), typeof(Short) },
            { typeof(UnsignedLongPropertyHandler), typeof(UnsignedLong) },
            { typeof(LongPropertyHandler), typeof(Long) },
            { typeof(BooleanPropertyHandler), typeof(Boolean) },
            { typeof(EnumerationPropertyHandler), typeof(Enum) },
            { typeof(FloatPropertyHandler), typeof(Float) },
            { typeof(DoublePropertyHandler), typeof(Double) }
        };

        /// <summary>
        /// Maps a stored object element's runtime type to the class data type, so CurrentHandler
        /// can find the sub-handler for whatever element the container holds. Object element types
        /// absent here, other than None and Numeric, throw KeyNotFoundException there.
        /// </summary>
        private static readonly Dictionary<Type, Type> objectTypesToClassDataTypes = new Dictionary<Type, Type>
        {
            { typeof(Objects.Elements.UnsignedByte),    typeof(UnsignedByte) },
            { typeof(Objects.Elements.UnsignedShort),   typeof(UnsignedShort) },
            { typeof(Objects.Elements.Short),           typeof(Short) },
            { typeof(Objects.Elements.UnsignedLong),    typeof(UnsignedLong) },
            { typeof(Objects.Elements.Long),            typeof(Long) },
            { typeof(Objects.Elements.Boolean),         typeof(Boolean) },
            { typeof(Objects.Elements.Enum),            typeof(Enum) },
            { typeof(Objects.Elements.Float),           typeof(Float) },
            { typeof(Objects.Elements.Double),          typeof(Double) }
        };

        /// <summary>
        /// Maps the runtime type of a plain value passed to SetValue to its class data type; for
        /// example, an int goes to Long and a uint to UnsignedLong. Lookup is by exact type, so a
        /// value of any other type, such as long or decimal, throws KeyNotFoundException.
        /// </summary>
        private static readonly Dictionary<Type, Type> basicTypesToClassDataTypes = new Dictionary<Type, Type>
        {
            { typeof(byte),             typeof(UnsignedByte) },
            { typeof(ushort),            typeof(UnsignedShort) },
            { typeof(short),            typeof(Short) },
            { typeof(uint),             typeof(UnsignedLong) },
            { typeof(int),              typeof(Long) },
            { typeof(bool),             typeof(Boolean) },
            { typeof(System.Enum),             typeof(Enum) },
            { typeof(float),            typeof(Float) },
            { typeof(double),           typeof(Double) }
        };

        /// <summary>
        /// Maps an element name to the plain type used by basicTypesToClassDataTypes, so SetElement
        /// resolves a name in two steps, for example "unsignedShort" to ushort to UnsignedShort.
        /// Names absent here throw KeyNotFoundException.
        /// </summary>
        private static readonly Dictionary<string, Type> typeStringsToBasicTypes = new Dictionary<string, Type>
        {
            { "unsignedByte",   typeof(byte) },
            { "unsignedShort",  typeof(ushort) },
            { "short",          typeof(short) },
            { "unsignedLong",   typeof(uint) },
            { "long",           typeof(int) },
            { "boolean",        typeof(bool) },
            { "enum",           typeof(System.Enum) },
            { "float",          typeof(float) },
            { "double",         typeof(double) }
        };

        /// <summary>
        /// Gets As unsigned byte.
        /// </summary>
        /// <returns></returns>
        public override UnsignedBytePropertyHandler AsUnsignedByte() => (UnsignedBytePropertyHandler)handlers[typeof(UnsignedByte)];

        /// <summary>
        /// Gets As unsigned short.
        /// </summary>
        /// <returns></returns>
        public override UnsignedShortPropertyHandler AsUnsignedShort() => (UnsignedShortPropertyHandler)handlers[typeof(UnsignedShort)];

        /// <summary>
        /// Gets As short.
        /// </summary>
        /// <returns></returns>
        public override ShortPropertyHandler AsShort() => (ShortPropertyHandler)handlers[typeof(Short)];

        /// <summary>
        /// Gets As unsigned long.
        /// </summary>
        /// <returns></returns>
        public override UnsignedLongPropertyHandler AsUnsignedLong() => (UnsignedLongPropertyHandler)handlers[typeof(UnsignedLong)];

        /// <summary>
        /// Gets As long.
        /// </summary>
        /// <returns></returns>
        public override LongPropertyHandler AsLong() => (LongPropertyHandler)handlers[typeof(Long)];

        /// <summary>
        /// Gets As boolean.
        /// </summary>
        /// <returns></returns>
        public override BooleanPropertyHandler AsBoolean() => (BooleanPropertyHandler)handlers[typeof(Boolean)];

        /// <summary>
        /// Gets As enum.
        /// </summary>
        /// <returns></returns>
        public override EnumerationPropertyHandler AsEnum() => (EnumerationPropertyHandler)handlers[typeof(Enum)];

        /// <summary>
        /// Gets As float.
        /// </summary>
        /// <returns></returns>
        public override FloatPropertyHandler AsFloat() => (FloatPropertyHandler)handlers[typeof(Float)];

        /// <summary>
        /// Gets As double.
        /// </summary>
        /// <returns></returns>
        public override DoublePropertyHandler AsDouble() => (DoublePropertyHandler)handlers[typeof(Double)];

        /// <summary>
        /// Gets the current handler.
        /// </summary>
        /// <value>The current handler.</value>
        private PropertyHandler CurrentHandler
        {
            // Recomputed on every read from the container and the default, so it follows any
            // change made by undo, redo or another handler. A null result means the slot is nil or
            // has no typed default.
            get
            {
                if (ValueContainer.Contains(Indexer))
                {
                    // The stored element decides the handler whatever the default is. None and
                    // untyped Numeric elements carry no typed value, so no sub-handler applies.
                    Type type = ValueContainer[Indexer].GetType();
                    if (type == typeof(Objects.Elements.None))
                    {
                        return null;
                    }

                    if (type == typeof(Objects.Elements.Numeric))
                    {
                        return null;
                    }

                    // Two-step lookup: for example, a stored Objects.Elements.Short maps to class
                    // data Short and then to the ShortPropertyHandler.
                    return handlers[objectTypesToClassDataTypes[type]];
                }
                else
                {
                    // With nothing stored, the default's type picks the handler, so a slot whose
                    // default is a Double reads through the DoublePropertyHandler even before any
                    // value is written.
                    IValue defaultValue = DefaultValue;
                    if (defaultValue != null && (defaultValue.IsNot<None>()) && (defaultValue.IsNot<Numeric>()))
                    {
                        return handlers[defaultValue.GetType()];
                    }
                }

                // Reached when nothing is stored and the default is None or untyped Numeric.
                return null;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is default.
        /// </summary>
        /// <value><c>true</c> if this instance is default; otherwise, <c>false</c>.</value>
        public override bool IsDefault
        {
            get
            {
                // An index with no stored entry always reads as default, whatever the default
                // element is.
                if (!ValueContainer.Contains(Indexer))
                {
                    return true;
                }

                // A stored entry that reads as null, such as a nil Numeric element, counts as
                // default only when the default itself is null, None or untyped Numeric. Against a
                // typed default like Float, it counts as changed.
                if (Value == null)
                {
                    IValue defaultValue = DefaultValue;
                    return defaultValue == null || defaultValue is None || defaultValue is Numeric;
                }

                // Otherwise the typed sub-handler judges default-ness against its own filtered
                // default.
                return CurrentHandler.IsDefault;
            }
        }

        /// <summary>
        /// Gets the default element function.
        /// </summary>
        /// <value>The default element function.</value>
        private Func<int, IValue> DefaultElementFunc { get; }

        /// <summary>
        /// Gets the default value.
        /// </summary>
        /// <value>The default value.</value>
        private IValue DefaultValue => DefaultElementFunc(Indexer);

        /// <summary>
        /// Gets the indexer.
        /// </summary>
        /// <value>The indexer.</value>
        public override int Indexer { get => base.Indexer; internal set
            {
                // Sub-handlers read and write the container at their own index, so each one must
                // move with this handler; otherwise they would address a different slot.
                base.Indexer = value;
                foreach(PropertyHandler handler in handlers.Values)
                {
                    handler.Indexer = value;
                }
            }  }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <returns></returns>
        protected override object GetValue()
        {
            // Read once into a local, since each read of CurrentHandler re-inspects the container.
            // With no typed handler, the nil or untyped slot reads as null.
            PropertyHandler currentHandler = CurrentHandler;
            if (currentHandler == null)
            {
                return null;
            }

            return currentHandler.Value;
        }

        /// <summary>
        /// Sets the value.
        /// </summary>
        /// <param name="value">The value.</param>
        protected override void SetValue(object value)
        {
            // Null clears the slot to nil. The container's PruneOnDefault flag decides whether the
            // entry may be deleted instead of stored as a nil element, subject to the default
            // check in SetToNil.
            if (ReferenceEquals(value, null))
            {
                SetToNil(ValueContainer.PruneOnDefault);
                return;
            }

            // The value's runtime type picks the sub-handler, which then performs the write; for
            // example, 3.5f routes to FloatPropertyHandler and (short)7 to ShortPropertyHandler.
            Type type = value.GetType();   // This should be a base type
            Type classDataType = basicTypesToClassDataTypes[type];
            handlers[classDataType].Value = value;
        }

        /// <summary>
        /// Clears to the default value.
        /// </summary>
        public override void ClearToDefault()
        {
            // A null or None default means the default state is nil, so clearing goes through the
            // nil path of SetValue.
            IValue defaultValue = DefaultValue;
            if (defaultValue == null || defaultValue is None)
            {
                SetValue(null);
                return;
            }

            // Otherwise clearing is handed to the sub-handler keyed by the default's runtime type.
            handlers[defaultValue.GetType()].ClearToDefault();
        }

        /// <summary>
        /// Gets the default element.
        /// </summary>
        /// <param name="optionalParentElement">The optional parent element.</param>
        /// <returns></returns>
        public override ObjectElement GetDefaultElement(IValueParent optionalParentElement = null)
        {
            // Without a typed default, the default element is a fresh untyped Numeric marked Null.
            // It is attached under the parent's object element when a parent is given, and has no
            // parent otherwise.
            IValue defaultValue = DefaultValue;
            if (defaultValue == null || defaultValue is None)
            {
                return new Objects.Elements.Numeric(optionalParentElement?.AsObjectElement(), State)
                {
                    Null = true
                };
            }

            // A typed default is built by its own sub-handler, whose filtered default function
            // returns that same typed element.
            return handlers[defaultValue.GetType()].GetDefaultElement(optionalParentElement);
        }

        // For numeric types, the data type is contained in the element, so no validation is necessary here.
        /// <summary>
        /// Validates the data type.
        /// </summary>
        /// <returns></returns>
        protected override List<Failure> ValidateDataType()
        {
            return new List<Failure>(0);
        }

        /// <summary>
        /// Gets the element.
        /// </summary>
        /// <param name="optionalParentElement">The optional parent element.</param>
        /// <returns></returns>
        public override ObjectElement GetElement(IValueParent optionalParentElement = null)
        {
            // A stored or default typed value is rendered by its sub-handler; otherwise the base
            // class builds the element.
            if (CurrentHandler != null)
            {
                return CurrentHandler.GetElement(optionalParentElement);
            }

            return base.GetElement(optionalParentElement);
        }

        /// <summary>
        /// Sets the element.
        /// </summary>
        /// <param name="value">The value.</param>
        public override void SetElement(Objects.Elements.IValue value)
        {
            // The cast requires an ObjectElement and throws InvalidCastException for other IValue
            // implementations. A None or untyped Numeric element is written as nil rather than
            // passed to a typed handler.
            ObjectElement element = (ObjectElement)value;
            if (element as Objects.Elements.Numeric != null || value as Objects.Elements.None != null)
            {
                SetToNil(ValueContainer.PruneOnDefault);
                return;
            }

            // The element's name picks the sub-handler; for example, an element named "double"
            // resolves to double, then Double, then DoublePropertyHandler.
            Type type = typeStringsToBasicTypes[element.ElementName];
            Type classDataType = basicTypesToClassDataTypes[type];
            handlers[classDataType].SetElement(value);
        }

        /// <summary>
        /// Creates the element.
        /// </summary>
        /// <param name="parentContainer">The parent container.</param>
        /// <returns></returns>
        private Objects.Elements.Numeric CreateElement(IValueParent parentContainer)
        {
            // Builds a nil Numeric under the parent's object element and also assigns it as the
            // parent's Value, so the caller gets an element already linked in. parentContainer
            // must not be null.
            Objects.Elements.Numeric returnElement = new Objects.Elements.Numeric(parentContainer.AsObjectElement(), State)
            {
                Null = true,
            };

            parentContainer.Value = returnElement;

            return returnElement;
        }

        /// <summary>
        /// Sets to nil.
        /// </summary>
        /// <param name="canPruneValue">if set to <c>true</c> [can prune value].</param>
        private void SetToNil(bool canPruneValue)
        {
            IValue defaultValue = DefaultValue;
            // Pruning is allowed only when the caller permits it and the default is nil too:
            // either None, or a class data element carrying a Nil attribute that reads as true,
            // with false used when it does not parse. Otherwise deleting the entry would make the
            // slot read its non-nil default, so an explicit nil element is written instead.
            canPruneValue = canPruneValue && (defaultValue is None || (defaultValue as ClassDataElement)?.Attributes.Keys.Contains(DomConstants.Nil) == true && ((DomNodeAttributesCollection)(defaultValue as ClassDataElement).Attributes)[DomConstants.Nil].ToBoolean(false));
            // A present but null entry counts as not specific and is treated like a missing one.
            // Only an exact untyped Numeric element counts as numeric; typed elements fall to the
            // replace branch.
            bool valueIsSpecific = ValueContainer.Contains(Indexer) && ValueContainer[Indexer] != null;
            bool valueIsNumeric = valueIsSpecific && ValueContainer[Indexer].GetType() == typeof(Objects.Elements.Numeric);

            // Four cases follow: create a nil element, replace a typed element with one, set nil
            // content on an existing Numeric, or delete the entry. With pruning allowed and
            // nothing stored, the slot already reads as its nil default and nothing is done.
            if (!canPruneValue && !valueIsSpecific)
            {
                // Create a new element but clear the values...
                using (TransactionToken trans = State.UndoRedo.StartTransaction("undoredo.set.property.id.to", new object[] { Indexer, null }))
                {
                    // Runs inside the transaction before the undoable, so the do action can create
                    // the value parent afterwards. Undo simply deletes the created entry.
                    EnsureRootElementIsPresent();
                    State.UndoRedo.Do(
                        new Undoable(
                            State,
                            () =>
                            {
                                IValueParent container = ValueContainer.CreateValueParent(Indexer);
                                Objects.Elements.Numeric numeric = CreateElement(container);
                                ValueContainer[Indexer] = numeric;
                                // Both the do and undo actions raise NotifyValueChanged, so
                                // listeners are told of redo and undo alike.
                                NotifyValueChanged();
                            },
                            () =>
                            {
                                ValueContainer.Delete(Indexer);
                                NotifyValueChanged();
                            },
                            "undoredo.set.property.id.to",
                            new object[] { Indexer, null }
                        )
                        );
                }
            }
            else if (!canPruneValue && valueIsSpecific && !valueIsNumeric)
            {
                // Replace the non-numeric value (but it is specific)...
                using (TransactionToken trans = State.UndoRedo.StartTransaction("undoredo.set.property.id.to", new object[] { Indexer, null }))
                {
                    // The existing element is captured before the change, so undo puts back that
                    // same element reference.
                    Objects.Elements.IValue previous = ValueContainer[Indexer];
                    EnsureRootElementIsPresent();
                    State.UndoRedo.Do(
                        new Undoable(
                            State,
                            () =>
                            {
                                IValueParent container = ValueContainer.CreateValueParent(Indexer);
                                Objects.Elements.Numeric element = CreateElement(container);
                                ValueContainer[Indexer] = element;
                                NotifyValueChanged();
                            },
                            () =>
                            {
                                ValueContainer[Indexer] = previous;
                                NotifyValueChanged();
                            },
                            "undoredo.set.property.id.to",
                            new object[] { Indexer, null }
                        )
                        );
                }
            }
            else if (!canPruneValue && valueIsSpecific && valueIsNumeric)
            {
                // Set the nil on the numeric (potentially)..
                ElementState previous = ValueContainer.GetChildContent(Indexer);

                static ElementState ValueToElementState() => new ElementState((string)null);

                // The target is an ElementState built from a null string, compared with the
                // content already stored on the Numeric.
                ElementState newState = ValueToElementState();
                // When the stored content already equals the target, nothing is recorded, so
                // repeating a nil write adds no undo step.
                if (!newState.Equals(previous))
                {
                    using (TransactionToken trans = State.UndoRedo.StartTransaction("undoredo.set.property.id.to", new object[] { Indexer, null }))
                    {
                        EnsureRootElementIsPresent();
                        State.UndoRedo.Do(
                            new Undoable(
                                State,
                                () =>
                                {
                                    ValueContainer.SetChildContent(Indexer, newState);
                                    NotifyValueChanged();
                                },
                                () =>
                                {
                                    ValueContainer.SetChildContent(Indexer, previous);
                                    NotifyValueChanged();
                                },
                                "undoredo.set.property.id.to",
                                new object[] { Indexer, null }
                            )
                        );
                    }
                }
            }
            else if (canPruneValue && valueIsSpecific)
            {
                // Deleting the entry lets the slot fall back to its nil default. This branch
                // records a single undoable without a transaction or EnsureRootElementIsPresent,
                // and undo restores the captured element.
                Objects.Elements.IValue previous = ValueContainer[Indexer];
                State.UndoRedo.Do(
                    new Undoable(
                        State,
                        () =>
                        {
                            ValueContainer.Delete(Indexer);
                            NotifyValueChanged();
                        },
                        () =>
                        {
                            ValueContainer[Indexer] = previous;
                            NotifyValueChanged();
                        },
                        "undoredo.set.property.id.to",
                        new object[] { Indexer, null }
                    )
                );
            }
        }

        private void CreateHandlerInstance(Type handler, IProperty property)
        {
            // Filters the shared default per sub-handler: a sub-handler sees the default only when
            // its runtime type equals its own class data type, and null otherwise. For example,
            // with a Long default only LongPropertyHandler gets an element.
            Func<int, IValue> func = (i) =>
            {
                IValue result = DefaultElementFunc(i);
                if (result == null || handlersToClassDataTypes[handler] != result.GetType())
                {
                    return null;
                }

                return result;
            };

            // Looks up a public constructor with exactly this parameter list; func.GetType() is
            // Func<int, IValue>. A handler type lacking it gets a null ConstructorInfo, and Invoke
            // then throws NullReferenceException.
            System.Reflection.ConstructorInfo constructor = handler.GetConstructor(
                new[]
                {
                    typeof(PropertyHandler),
                    typeof(IProperty),
                    typeof(int),
                    typeof(IValueContainer),
                    func.GetType(),
                    typeof(State)
                }
            );

            // Each sub-handler gets this handler as parent plus the same property, index,
            // container and state, so all nine act on the same slot. The entry is keyed by class
            // data type, matching the lookups in the As methods.
            handlers[handlersToClassDataTypes[handler]] = (PropertyHandler)constructor.Invoke(
                new object[]
                {
                    this,
                    property,
                    Indexer,
                    ValueContainer,
                    func,
                    State
                }
            );
        }
    }
}
