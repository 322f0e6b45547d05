/*
 * Picks a property handler type for a requested pattern and builds an instance of it through
 * reflection. The constructor fills a list of patterns that map property type names, plain or
 * nullable, to handler classes, and AddPattern can append more. Create scores every registered
 * pattern against the requested one, keeps the highest scorer, and then calls one of two
 * constructor shapes on the chosen type. Which shape it uses depends on whether a default value
 * function was supplied.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects
{
    public class PropertyHandlerFactory
    {
        /// <summary>
        /// Registered patterns in the order they were added; Create depends on this order to break
        /// ties between equal scores.
        /// </summary>
        private List<PropertyHandlerPattern> Patterns { get; }

        public PropertyHandlerFactory()
        {
            // The list must exist before the AddPattern calls below, because AddPattern appends to
            // it.
            Patterns = new List<PropertyHandlerPattern>();

            // Non-nullable patterns are registered first. If a nullable pattern and its plain
            // counterpart score the same in Create, the one registered earlier wins.
            AddPattern(new PropertyHandlerPattern {PropertyType = "time", Handler = typeof(TimePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "date", Handler = typeof(DatePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "float", Handler = typeof(FloatPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "double", Handler = typeof(DoublePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "unsignedByte", Handler = typeof(UnsignedBytePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "unsignedLong", Handler = typeof(UnsignedLongPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "unsignedShort", Handler = typeof(UnsignedShortPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "enum", Handler = typeof(EnumerationPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "string", Handler = typeof(StringPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "hexBinary", Handler = typeof(HexBinaryPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "boolean", Handler = typeof(BooleanPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "short", Handler = typeof(ShortPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "array", Handler = typeof(ArrayPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "listof", Handler = typeof(ListOfPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "numeric", Handler = typeof(NumericPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "struct", Handler = typeof(StructPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "bits", Handler = typeof(BitsPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "objref", Handler = typeof(ObjectReferencePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "BACoid", Handler = typeof(BACoidPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "long", Handler = typeof(LongPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "attrref", Handler = typeof(AttributeReferencePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "oid", Handler = typeof(OIdPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "list", Handler = typeof(ListPropertyHandler)});

            // Each nullable entry reuses a type name from the block above with Nullable set.
            // Matching can therefore tell the two apart only through how Match treats the Nullable
            // flag.
            AddPattern(new PropertyHandlerPattern {PropertyType = "boolean", Nullable = true, Handler = typeof(NullableBooleanPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "bits", Nullable = true, Handler = typeof(NullableBitsPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "time", Nullable = true, Handler = typeof(NullableTimePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "date", Nullable = true, Handler = typeof(NullableDatePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "float", Nullable = true, Handler = typeof(NullableFloatPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "double", Nullable = true, Handler = typeof(NullableDoublePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "unsignedByte", Nullable = true, Handler = typeof(NullableUnsignedBytePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "unsignedLong", Nullable = true, Handler = typeof(NullableUnsignedLongPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "unsignedShort", Nullable = true, Handler = typeof(NullableUnsignedShortPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "enum", Nullable = true, Handler = typeof(NullableEnumerationPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "string", Nullable = true, Handler = typeof(NullableStringPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "hexBinary", Nullable = true, Handler = typeof(NullableHexBinaryPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "short", Nullable = true, Handler = typeof(NullableShortPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "numeric", Nullable = true, Handler = typeof(NullableNumericPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "objref", Nullable = true, Handler = typeof(NullableObjectReferencePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "BACoid", Nullable = true, Handler = typeof(NullableBACoidPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "long", Nullable = true, Handler = typeof(NullableLongPropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "attrref", Nullable = true, Handler = typeof(NullableAttributeReferencePropertyHandler)});
            AddPattern(new PropertyHandlerPattern {PropertyType = "oid", Nullable = true, Handler = typeof(NullableOIdPropertyHandler)});
        }
        
        /// <summary>
        /// Appends without checking for duplicates. A pattern added here comes after every built-in
        /// one, so it is chosen only when it scores strictly higher than all of them.
        /// </summary>
        public void AddPattern(PropertyHandlerPattern pattern)
        {
            Patterns.Add(pattern);
        }

        /// <summary>
        /// The pattern argument describes the property to handle and is compared with each
        /// registered pattern, not stored. The remaining arguments are passed through to the
        /// handler's constructor.
        /// </summary>
        public PropertyHandler Create(PropertyHandlerPattern pattern, PropertyHandler parentHandler, int indexer, IProperty propertyParent, Func<int, IValue> defaultValueFunc, IValueContainer valueParent, State state)
        {
            // Best score so far. Starting at zero means a registered pattern scoring zero or less
            // can never be selected.
            var eval = 0;

            PropertyHandlerPattern handlerPattern = null;

            for (var i = 0; i < Patterns.Count; i++)
            {
                var val = Patterns[i].Match(pattern);

                // The comparison is strict, so on a tie the first registered pattern is kept. For
                // example, if entries at positions 3 and 20 both score 2, position 3 wins because
                // position 20 does not exceed it.
                if (val > eval)
                {
                    handlerPattern = Patterns[i];
                    eval = val;
                }
            }

            // Reached when no pattern scored above zero, including when the list is empty. The
            // message names the property by its indexer, formatted with the invariant culture,
            // e.g. "property 7."
            if (handlerPattern == null)
                throw new Exception("Unable to find a property handler to handle property "+indexer.ToString(CultureInfo.InvariantCulture)+".");

            var type = handlerPattern.Handler;

            // A supplied default value function selects the six-parameter constructor. Without
            // one, the five-parameter constructor is used instead.
            if (defaultValueFunc != null)
            {
                // The fifth parameter type is the delegate's runtime type, obtained with GetType.
                // The handler must declare a constructor whose parameter has exactly that type, or
                // the lookup returns null.
                var defConstructor2 = type.GetConstructor(new[] { typeof(PropertyHandler), typeof(IProperty), typeof(int), typeof(IValueContainer), defaultValueFunc.GetType(), typeof(State) });

                if (defConstructor2 == null)
                    throw new Exception(string.Format("Unable to find a suitable constructor for {0}.", type));

                // The argument array must follow the constructor's parameter order: parent
                // handler, property, indexer, value container, default function, state. This is
                // not the order Create receives them in. Because of the as cast, a handler type
                // that does not derive from PropertyHandler yields null rather than an exception.
                return defConstructor2.Invoke(new object[] {parentHandler, propertyParent, indexer, valueParent, defaultValueFunc, state}) as PropertyHandler;
            }

            // This constructor has the same shape as the one above, minus the default value
            // function.
            var defConstructor = type.GetConstructor(new[] {typeof(PropertyHandler), typeof(IProperty), typeof(int), typeof(IValueContainer), typeof(State)});

            if (defConstructor == null)
                throw new Exception(string.Format("Unable to find a suitable constructor for {0}.", type));

            // Any exception thrown inside the handler's constructor reaches the caller wrapped by
            // reflection's Invoke, not in its original form.
            return defConstructor.Invoke(new object[] { parentHandler, propertyParent, indexer, valueParent, state}) as PropertyHandler;
        }
    }
}
