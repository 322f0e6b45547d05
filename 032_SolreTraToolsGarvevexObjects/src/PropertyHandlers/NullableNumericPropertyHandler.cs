/*
 * Presents one numeric or boolean property slot through whichever of nine typed sub-handlers
 * matches the element currently stored, or the default when nothing is stored. Both constructors
 * build every sub-handler up front by reflection and key them by class-data type. Element types,
 * CLR value types and element names are each translated to that key by a static table. Reads,
 * defaults and IsDefault go to the sub-handler that CurrentHandler picks, and writes are routed by
 * the incoming value's CLR type or element name. Null writes become undoable edits on the shared
 * value container.
 */
using System.Collections.Generic;
using System.Linq;
using System;
using System.Reflection;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;
using Boolean = SolreTra.Tools.Garvevex.Classes.Elements.Boolean;
using Double = SolreTra.Tools.Garvevex.Classes.Elements.Double;
using Enum = SolreTra.Tools.Garvevex.Classes.Elements.Enum;
using Float = SolreTra.Tools.Garvevex.Classes.Elements.Float;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;
using Long = SolreTra.Tools.Garvevex.Classes.Elements.Long;
using Short = SolreTra.Tools.Garvevex.Classes.Elements.Short;
using UnsignedByte = SolreTra.Tools.Garvevex.Classes.Elements.UnsignedByte;
using UnsignedLong = SolreTra.Tools.Garvevex.Classes.Elements.UnsignedLong;
using UnsignedShort = SolreTra.Tools.Garvevex.Classes.Elements.UnsignedShort;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class NullableNumericPropertyHandler : PropertyHandlerWithClassData<NumericProperty>
    {
        /// <summary>
        /// Keyed by class-data type and filled only by the constructors, with one entry per
        /// class-data type.
        /// </summary>
        private readonly Dictionary<Type, PropertyHandler> handlers = new Dictionary<Type, PropertyHandler>();

        /// <summary>
        /// Builds the sub-handlers around a default-element function.
        /// </summary>
        public NullableNumericPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state) : base(parentHandler)
        {
            State = state;
            // The index is set before any sub-handler exists, so the Indexer setter's loop touches
            // nothing here; each sub-handler gets the index through its constructor arguments
            // instead.
            Indexer = indexer;
            ValueContainer = objectValue;
            DefaultElementFunc = defaultElementFunc.ThrowOnNullArgument(nameof(defaultElementFunc));

            IValue initialDefaultElement = DefaultElementFunc(indexer);

            Type initialHandlerType = null;

            if (initialDefaultElement != null)
            {
                // The sub-handler whose class-data type equals the default's type is built first.
                // The default's type must appear among the map's values, since First throws
                // InvalidOperationException otherwise.
                initialHandlerType = handlersToClassDataTypes.First(kvp => kvp.Value == initialDefaultElement.GetType()).Key;
                LoadHandler(initialHandlerType);
            }

            // The remaining sub-handlers are built afterwards, so all nine exist whichever default
            // was found.
            foreach (var handler in handlersToClassDataTypes.Keys)
                if (handler != initialHandlerType)
                    LoadHandler(handler);

            void LoadHandler(Type handler)
            {
                // Each sub-handler sees the shared default only when the element's type equals its
                // own class-data type, and null otherwise. For example, with a Float default the
                // FloatPropertyHandler receives it while the DoublePropertyHandler gets null. The
                // function is evaluated on each call, so a default that varies with the index is
                // filtered afresh.
                Func<int, IValue> defElementFunc = i =>
                {
                    var defElement = DefaultElementFunc(i);

                    if (defElement == null ||
                        handlersToClassDataTypes[handler] != defElement.GetType())
                        return null;

                    return defElement;
                };

                // The lambda's runtime type is Func<int, IValue>, so each sub-handler type needs a
                // public constructor taking these six parameters in this order.
                ConstructorInfo con = handler.GetConstructor(new[]
                {
                    typeof(PropertyHandler),
                    typeof(IProperty),
                    typeof(int),
                    typeof(IValueContainer),
                    defElementFunc.GetType(),
                    typeof(State)
                });

                // Sub-handlers get this instance as their parent and are stored under their
                // class-data type, the key that every other member uses.
                handlers[handlersToClassDataTypes[handler]] = (PropertyHandler)con.Invoke(
                    new object[] { this, property, indexer, objectValue, defElementFunc, state });
            }
        }

        /// <summary>
        /// Builds the sub-handlers without defaults: the composite's own default function yields
        /// null, and each sub-handler is made through its five-parameter constructor, which takes
        /// no default function.
        /// </summary>
        public NullableNumericPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, State state) : base(parentHandler)
        {
            State = state;
            Indexer = indexer;
            ValueContainer = objectValue;
            DefaultElementFunc = _ => null;

            foreach (var handler in handlersToClassDataTypes.Keys)
            {
                ConstructorInfo con = handler.GetConstructor(new[]
                {
                    typeof(PropertyHandler),
                    typeof(IProperty),
                    typeof(int),
                    typeof(IValueContainer),
                    typeof(State)
                });

                handlers[handlersToClassDataTypes[handler]] = (PropertyHandler)con.Invoke(
                    new object[] { this, property, indexer, objectValue, state });
            }
        }

        /// <summary>
        /// Maps each sub-handler type to the class-data type it handles; its keys drive
        /// construction and its values become the keys of handlers.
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
        /// Translates the type of an element stored in the container into a class-data type for
        /// CurrentHandler.
        /// </summary>
        private static readonly Dictionary<Type, Type> objectTypesToClassDataTypes = new Dictionary<Type, Type>
        {
            { typeof(Elements.UnsignedByte), typeof(UnsignedByte) },
            { typeof(Elements.UnsignedShort), typeof(UnsignedShort) },
            { typeof(Elements.Short), typeof(Short) },
            { typeof(Elements.UnsignedLong), typeof(UnsignedLong) },
            { typeof(Elements.Long), typeof(Long) },
            { typeof(Elements.Boolean), typeof(Boolean) },
            { typeof(Elements.Enum), typeof(Enum) },
            { typeof(Elements.Float), typeof(Float) },
            { typeof(Elements.Double), typeof(Double) }
        };

        /// <summary>
        /// Translates the CLR type of a value passed to SetValue; for example a boxed ushort
        /// resolves to UnsignedShort, while uint pairs with UnsignedLong and int with Long.
        /// </summary>
        private static readonly Dictionary<Type, Type> basicTypesToClassDataTypes = new Dictionary<Type, Type>
        {
            { typeof(byte), typeof(UnsignedByte) },
            { typeof(ushort), typeof(UnsignedShort) },
            { typeof(short), typeof(Short) },
            { typeof(uint), typeof(UnsignedLong) },
            { typeof(int), typeof(Long) },
            { typeof(bool), typeof(Boolean) },
            { typeof(System.Enum), typeof(Enum) },
            { typeof(float), typeof(Float) },
            { typeof(double), typeof(Double) }
        };

        /// <summary>
        /// Translates an element name into a CLR type, which basicTypesToClassDataTypes then turns
        /// into a class-data type; "long" gives int and thus Long.
        /// </summary>
        private static readonly Dictionary<string, Type> typeStringsToBasicTypes = new Dictionary<string, Type>
        {
            { "unsignedByte", typeof(byte) },
            { "unsignedShort", typeof(ushort) },
            { "short", typeof(short) },
            { "unsignedLong", typeof(uint) },
            { "long", typeof(int) },
            { "boolean", typeof(bool) },
            { "enum", typeof(System.Enum) },
            { "float", typeof(float) },
            { "double", typeof(double) }
        };

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.ListOf;

        /// <summary>
        /// Reports the active sub-handler's type, and falls back to the composite's own flags when
        /// no sub-handler is active.
        /// </summary>
        public PropertyHandlerTypes NumericHandlerType => CurrentHandler?.HandlerType ??
                                                          PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.ListOf;

        /// <summary>
        /// Picks the sub-handler that governs the slot, or null when the slot holds no typed value.
        /// A stored element flagged null or with blank content, or a None or Numeric element,
        /// yields null. With nothing stored, the default's class-data type decides, so an unset
        /// slot with a Double default reads through the DoublePropertyHandler.
        /// </summary>
        private PropertyHandler CurrentHandler
        {
            get
            {
                if (ValueContainer.Contains(Indexer))
                {
                    if (ValueContainer[Indexer] is ObjectElementWithContent content &&
                        (content.Null || string.IsNullOrWhiteSpace(content.Content)))
                        return null;

                    var elemType = ValueContainer[Indexer].GetType();

                    if (elemType == typeof(Elements.None) || elemType == typeof(Elements.Numeric))
                        return null;

                    // A stored element type missing from objectTypesToClassDataTypes raises
                    // KeyNotFoundException here.
                    return handlers[objectTypesToClassDataTypes[elemType]];
                }
                else
                {
                    var value = DefaultValue;
                    if (value != null)
                        return handlers[value.GetType()];
                    else
                        return null;
                }
            }
        }

        private Func<int, IValue> DefaultElementFunc { get; }
        /// <summary>
        /// Evaluated on every access at the current Indexer, so it follows index changes instead of
        /// keeping the construction-time default.
        /// </summary>
        private IValue DefaultValue => DefaultElementFunc(Indexer);

        public override int Indexer
        {
            get => base.Indexer;
            internal set
            {
                base.Indexer = value;
                // Every sub-handler gets the new index so that all of them address the same slot
                // as the composite.
                foreach (var val in handlers.Values)
                    val.Indexer = value;
            }
        }

        /// <summary>
        /// A slot counts as default when nothing is stored. When something is stored but reads as
        /// null, it is default only if no real default exists, so a stored null Numeric under a
        /// Float default is not default. Otherwise the active sub-handler decides.
        /// </summary>
        public override bool IsDefault => !ValueContainer.Contains(Indexer) ||
                                          (Value == null
                                              ? DefaultValue == null || DefaultValue is Classes.Elements.None
                                              : CurrentHandler.IsDefault);

        /// <summary>
        /// Without an active sub-handler the base class builds the element.
        /// </summary>
        public override ObjectElement GetElement(IValueParent optionalParentElement = null)
        {
            return CurrentHandler != null
                ? CurrentHandler.GetElement(optionalParentElement)
                : base.GetElement(optionalParentElement);
        }

        protected override object GetValue() => CurrentHandler?.Value;

        /// <summary>
        /// A null value goes through SetElement with a None element and so follows its undoable
        /// remove-or-store-null rules. Other values pick their sub-handler by CLR type; for example
        /// a short 7 goes to the ShortPropertyHandler. Types missing from
        /// basicTypesToClassDataTypes raise KeyNotFoundException.
        /// </summary>
        protected override void SetValue(object value)
        {
            if (ReferenceEquals(value, null))
            {
                SetElement(new Elements.None(null, State));
                return;
            }

            var type = basicTypesToClassDataTypes[value.GetType()];

            handlers[type].Value = value;
        }

        /// <summary>
        /// With no default the slot is set to null. Otherwise only the sub-handler matching the
        /// default's type is cleared, and if no entry matches that type nothing is cleared.
        /// </summary>
        public override void ClearToDefault()
        {
            var defaultValue = DefaultValue;

            if (defaultValue == null)
            {
                SetValue(null);
                return;
            }

            foreach (var handlerName in handlersToClassDataTypes.Keys)
                if (handlersToClassDataTypes[handlerName] == defaultValue.GetType())
                    handlers[handlersToClassDataTypes[handlerName]].ClearToDefault();
        }

        /// <summary>
        /// With no default, a null Numeric element under the optional parent stands for the empty
        /// value.
        /// </summary>
        public override ObjectElement GetDefaultElement(IValueParent optionalParentElement = null)
        {
            var defaultValue = DefaultValue;
            return defaultValue != null
                ? handlers[defaultValue.GetType()].GetDefaultElement(optionalParentElement)
                : new Elements.Numeric(optionalParentElement?.AsObjectElement(), State) { Null = true };
        }

        /// <summary>
        /// No type failures are raised at this level; the returned list is always empty.
        /// </summary>
        protected override List<Failure> ValidateDataType()
        {
            return new List<Failure>();
        }

        /// <summary>
        /// Each As accessor returns its typed sub-handler whatever kind the slot currently holds.
        /// The casts hold because each entry in handlers was built from the handler type mapped to
        /// that key.
        /// </summary>
        public override UnsignedBytePropertyHandler AsUnsignedByte()
            => (UnsignedBytePropertyHandler)handlers[typeof(UnsignedByte)];

        public override UnsignedShortPropertyHandler AsUnsignedShort()
            => (UnsignedShortPropertyHandler)handlers[typeof(UnsignedShort)];

        public override ShortPropertyHandler AsShort()
            => (ShortPropertyHandler)handlers[typeof(Short)];

        public override UnsignedLongPropertyHandler AsUnsignedLong()
            => (UnsignedLongPropertyHandler)handlers[typeof(UnsignedLong)];

        public override LongPropertyHandler AsLong()
            => (LongPropertyHandler)handlers[typeof(Long)];

        public override BooleanPropertyHandler AsBoolean()
            => (BooleanPropertyHandler)handlers[typeof(Boolean)];

        public override EnumerationPropertyHandler AsEnum()
            => (EnumerationPropertyHandler)handlers[typeof(Enum)];

        public override FloatPropertyHandler AsFloat()
            => (FloatPropertyHandler)handlers[typeof(Float)];

        public override DoublePropertyHandler AsDouble()
            => (DoublePropertyHandler)handlers[typeof(Double)];

        /// <summary>
        /// Elements named "numeric" and None elements clear the slot, and any other element goes to
        /// the sub-handler its name selects. Clearing has three outcomes, depending on whether a
        /// real default exists and whether the slot is stored.
        /// </summary>
        public override void SetElement(Elements.IValue value)
        {
            var element = (ObjectElement)value;

            if (element.ElementName == "numeric" ||
                value is Elements.None)
            {
                var defaultValue = DefaultValue;

                // With no real default, a stored slot is deleted in an undoable step whose undo
                // restores the old element; an unstored slot is left alone.
                if ((defaultValue == null || defaultValue is Classes.Elements.None) &&
                    ValueContainer.Contains(Indexer))
                {
                    //Remove
                    Elements.IValue oldValue = ValueContainer[Indexer];
                    State.UndoRedo.Do(new UndoRedo.Undoable(State,
                        () =>
                        {
                            ValueContainer.Delete(Indexer);
                            NotifyValueChanged();
                        }, () =>
                        {
                            ValueContainer[Indexer] = oldValue;
                            NotifyValueChanged();
                        }, "undoredo.set.property.id.to", Indexer, value));
                }
                else if (defaultValue == null || defaultValue is Classes.Elements.None)
                    return;
                else if (ValueContainer.Contains(Indexer))
                {
                    //Edit
                    Elements.IValue oldValue = ValueContainer[Indexer];
                    // With a real default, deleting the slot would let that default show again, so
                    // an explicit null Numeric replaces the stored element; undo puts the old
                    // element back.
                    State.UndoRedo.Do(new UndoRedo.Undoable(State,
                        () =>
                        {
                            var ValParent = ValueContainer.CreateValueParent(Indexer);

                            ValParent.Value = new Elements.Numeric(ValParent.AsObjectElement(), State) { Null = true };

                            ValueContainer[Indexer] = ValParent.Value;
                            NotifyValueChanged();
                        }, () =>
                        {
                            ValueContainer[Indexer] = oldValue;
                            NotifyValueChanged();
                        }, "undoredo.set.property.id.to", Indexer, value));
                }
                else
                    State.UndoRedo.Do(new UndoRedo.Undoable(State,
                        () =>
                        {
                            // The same null Numeric is inserted into an empty slot to override the
                            // default; undo deletes it again.
                            var ValParent = ValueContainer.CreateValueParent(Indexer);

                            ValParent.Value = new Elements.Numeric(ValParent.AsObjectElement(), State) { Null = true };

                            ValueContainer[Indexer] = ValParent.Value;
                            NotifyValueChanged();
                        }, () =>
                        {
                            ValueContainer.Delete(Indexer);
                            NotifyValueChanged();
                        }, "undoredo.set.property.id.to", Indexer, value));
            }
            else
            {
                // For example, an element named "unsignedShort" resolves to ushort, then
                // UnsignedShort, and is handed to the UnsignedShortPropertyHandler; a name missing
                // from the table raises KeyNotFoundException.
                Type containedType = typeStringsToBasicTypes[element.ElementName];
                Type valType = basicTypesToClassDataTypes[containedType];

                handlers[valType].SetElement(value);
            }
        }
    }
}
