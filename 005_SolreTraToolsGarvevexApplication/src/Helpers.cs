/*
 * Extension and utility helpers for the controllers. The ThrowOnFailure and OnFailure overloads
 * run a delegate and either replace its exception or fall back to another value, and Truncate
 * shortens strings. The state-text helpers take an enumeration set, look up that set's
 * translations for the locale of the first control sequence, and copy them into an object's
 * Inactive Text, Active Text, State Text and Number of States properties. The property type checks
 * all run before anything is written. The lookup helpers find which enumeration set a property
 * uses by checking the object's own property values first and then the class data.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    internal static class Helpers
    {
        #region -- GENERIC BEHAVIORS --
        /// <summary>
        /// Any exception from the action is discarded and replaced by the one the factory builds,
        /// so the original error and its stack trace are lost.
        /// </summary>
        public static void ThrowOnFailure(Action action, Func<Exception> exception)
        {
            try
            {
                action();
            }
            catch
            {
                throw exception();
            }
        }
        /// <summary>
        /// Passes the caught exception to the factory so it can be wrapped, for example as the
        /// inner exception of a more specific one.
        /// </summary>
        public static void ThrowOnFailure(Action action, Func<Exception, Exception> exception)
        {
            try
            {
                action();
            }
            catch (Exception issue)
            {
                throw exception(issue);
            }
        }
        /// <summary>
        /// Same as the action overload, but returns the delegate's result when it succeeds.
        /// </summary>
        public static T ThrowOnFailure<T>(Func<T> func, Func<Exception> exception)
        {
            try
            {
                return func();
            }
            catch
            {
                throw exception();
            }
        }
        public static T ThrowOnFailure<T>(Func<T> func, Func<Exception, Exception> exception)
        {
            try
            {
                return func();
            }
            catch (Exception issue)
            {
                throw exception(issue);
            }
        }
        /// <summary>
        /// Any exception from func is swallowed and the fallback's result is returned instead.
        /// onFailure runs only after a failure, and an exception thrown by onFailure itself does
        /// propagate.
        /// </summary>
        public static T OnFailure<T>(Func<T> func, Func<T> onFailure)
        {
            try
            {
                return func();
            }
            catch { }
            return onFailure();
        }
        /// <summary>
        /// Null and empty input come back unchanged. A longer string is cut to its first length
        /// characters, so "Heating" with 4 gives "Heat". A negative length makes Substring throw
        /// whenever the string is non-empty.
        /// </summary>
        public static string Truncate(this string str, int length)
        {
            if (string.IsNullOrEmpty(str))
            {
                return str;
            }
            else if (str.Length > length)
            {
                return str.Substring(0, length);
            }
            else
            {
                return str;
            }
        }
        #endregion
        public static string GetTypeAsString(this PropertyHandler propertyHandler)
        {
            return "";
        }
        /// <summary>
        /// Every handler may be null when the object lacks that property, and each step then skips
        /// it. All type checks run before any value is written, so a mismatch leaves the object
        /// untouched.
        /// </summary>
        public static void UpdateStatesTextRelatedProperties(this Object obj, EnumSet set)
        {
            var inactiveTextPropertyHandler = obj.Properties[AttributeSet.InactiveText];
            var activeTextPropertyHandler = obj.Properties[AttributeSet.ActiveText];
            var stateTextPropertyHandler = obj.Properties[AttributeSet.StateText];
            var numberOfStatesPropertyHandler = obj.Properties[AttributeSet.NumberOfStates];
            // A text property counts as valid when it is either a plain string or a nullable
            // string. Either form is enough for the later write.
            if (inactiveTextPropertyHandler.IsNotNull() && inactiveTextPropertyHandler.AsString() == null && inactiveTextPropertyHandler.AsNullableString() == null)
            {
                throw new UnexpectedClassDataException($"Cannot set the Inactive Text property on this object. The Inactive Text property is expected to be a string or nullable string, but it is of type {inactiveTextPropertyHandler.GetTypeAsString()}.");
            }
            if (activeTextPropertyHandler.IsNotNull() && activeTextPropertyHandler.AsString() == null && activeTextPropertyHandler.AsNullableString() == null)
            {
                throw new UnexpectedClassDataException($"Cannot set the Active Text property on this object. The Active Text property is expected to be a string or nullable string, but it is of type {activeTextPropertyHandler.GetTypeAsString()}.");
            }
            if (stateTextPropertyHandler.IsNotNull() && stateTextPropertyHandler.AsListOf() == null)
            {
                throw new UnexpectedClassDataException($"Cannot set the State Text property on this object. The State Text property is expected to be a listof, but it is of type {stateTextPropertyHandler.GetTypeAsString()}.");
            }
            if (numberOfStatesPropertyHandler.IsNotNull() && numberOfStatesPropertyHandler.AsUnsignedShort() == null)
            {
                throw new UnexpectedClassDataException($"Cannot set the Number of States property on this object. The Number of States property is expected to be an unsigned short, but it is of type {numberOfStatesPropertyHandler.GetTypeAsString()}.");
            }
            // Translations always come from the locale of the first control sequence. First throws
            // if the Caf has no control sequences.
            var localeId = obj.Objects.Caf.ControlSequences.First().Locale;
            // The enumeration set is turned into its integer value to select the translation set.
            // Keys inside that set are state indices.
            var translation = obj.Objects.Caf.GetTranslation(localeId).GetSet((int)set);
            if (inactiveTextPropertyHandler.IsNotNull())
            {
                // A null Size means no length limit, so the translation is written in full.
                var maxLength = (inactiveTextPropertyHandler.Property as StringProperty).Size;
                // A missing translation for index 0 leaves the property set to an empty string
                // rather than keeping its old value.
                var value = "";
                if (translation.Contains(0))
                {
                    value = maxLength.HasValue ? translation.Get(0).Truncate(maxLength.Value) : translation.Get(0);
                }
                // The earlier check made sure one of the two accessors is non-null, so the else
                // branch has a nullable string handler to write to.
                if (inactiveTextPropertyHandler.AsString().IsNotNull())
                {
                    inactiveTextPropertyHandler.AsString().Value = value;
                }
                else
                {
                    inactiveTextPropertyHandler.AsNullableString().Value = value;
                }
            }
            if (activeTextPropertyHandler.IsNotNull())
            {
                // Active Text mirrors Inactive Text, but takes its text from translation index 1.
                var maxLength = (activeTextPropertyHandler.Property as StringProperty).Size;
                var value = "";
                if (translation.Contains(1))
                {
                    value = maxLength.HasValue ? translation.Get(1).Truncate(maxLength.Value) : translation.Get(1);
                }
                if (activeTextPropertyHandler.AsString().IsNotNull())
                {
                    activeTextPropertyHandler.AsString().Value = value;
                }
                else
                {
                    activeTextPropertyHandler.AsNullableString().Value = value;
                }
            }
            if (stateTextPropertyHandler.IsNotNull() || numberOfStatesPropertyHandler.IsNotNull())
            {
                // The highest translation key decides how many states there are. First throws on
                // an empty set, so the set needs at least one translation for this branch.
                var maximumExistingTranslation = translation.OrderByDescending(kvp => kvp.Key).First().Key;
                // The count is capped by the set's declared Size when there is one. For keys 0, 1
                // and 3 the maximum is 3; a Size of 2 gives a count of min(2, 4) = 2, and no Size
                // gives 4.
                var translationCount = translation.Size.HasValue ? Math.Min(translation.Size.Value, maximumExistingTranslation + 1) : maximumExistingTranslation + 1;
                if (stateTextPropertyHandler.IsNotNull())
                {
                    var stateTextListOf = stateTextPropertyHandler.AsListOf();
                    // The list is always emptied, but it is only refilled when the object is
                    // BACnet-exposed, so a non-exposed object ends up with an empty State Text
                    // list.
                    stateTextListOf.Items.Clear();
                    if (obj.BacNetExposed)
                    {
                        // The length limit comes from the list's element definition, not from the
                        // list itself.
                        var maxLength = (((stateTextListOf.Property as ListOfProperty).UniqueProperty.Property) as StringProperty).Size;
                        for (var i = 0; i < translationCount; i++)
                        {
                            // Gaps in the keys become empty strings, so with keys 0, 1 and 3,
                            // entry 2 is "".
                            var value = "";
                            if (translation.Contains(i))
                            {
                                value = maxLength.HasValue ? translation.Get(i).Truncate(maxLength.Value) : translation.Get(i);
                            }
                            // Add appends a new item, and Last then addresses that same item to
                            // set its text.
                            stateTextListOf.Items.Add();
                            stateTextListOf.Items.Last().AsString().Value = value;
                        }
                    }
                }
                if (numberOfStatesPropertyHandler.IsNotNull())
                {
                    // Number of States ignores the Size cap used for the list. With keys 0, 1 and
                    // 3 and a Size of 2, State Text gets 2 entries while Number of States becomes
                    // 4.
                    numberOfStatesPropertyHandler.AsUnsignedShort().Value = (ushort)(maximumExistingTranslation + 1);
                }
            }
        }
        /// <summary>
        /// Checks StatesText before updating the related properties, so a StatesText of the wrong
        /// type stops the call before anything changes. The set is written back to StatesText only
        /// after the related properties succeed.
        /// </summary>
        public static void UpdateStatesText(this Object obj, EnumSet set)
        {
            var statesTextPropertyHandler = obj.Properties[AttributeSet.StatesText];
            if (statesTextPropertyHandler.IsNotNull() && statesTextPropertyHandler.AsEnum() == null)
            {
                throw new UnexpectedClassDataException($"Cannot set the States Text property on this object. The States Text property is expected to be an enum, but it is of type {statesTextPropertyHandler.GetTypeAsString()}.");
            }
            obj.UpdateStatesTextRelatedProperties(set);
            if (statesTextPropertyHandler.IsNotNull())
            {
                statesTextPropertyHandler.AsEnum().Value = new SolreTra.Tools.Garvevex.Objects.Enum((ushort)set);
            }
        }
        /// <summary>
        /// Works out the current set and then delegates to the overload above. The set comes from
        /// the object's StatesText value if the object has one, otherwise from the class-data
        /// default. If neither exists, or a nullable StatesText holds no value, nothing is updated.
        /// </summary>
        public static void UpdateStatesTextRelatedProperties(this Object obj)
        {
            EnumSet? set = null;
            var statesTextPropertyHandler = obj.Properties[AttributeSet.StatesText];
            if (statesTextPropertyHandler is not null)
            {
                if (statesTextPropertyHandler.AsEnum() is not null)
                {
                    set = (EnumSet)statesTextPropertyHandler.AsEnum().Value.Member;
                }
                else if (statesTextPropertyHandler.AsNullableEnum() is not null)
                {
                    set = (EnumSet?)statesTextPropertyHandler.AsNullableEnum()?.Value?.Member;
                }
                else
                {
                    throw new UnexpectedClassDataException($"Cannot update StatesText-relate properties for this object. The StatesText property is expected to be an enum, but it is of type {statesTextPropertyHandler.GetTypeAsString()}.");
                }
            }
            else
            {
                var statesTextProperty = obj.Objects.Caf.ClassData.GetProperty(obj.ClassId, AttributeSet.StatesText);
                if (statesTextProperty is not null)
                {
                    if (statesTextProperty.Type == "enum")
                    {
                        // A class default that is missing or not a number falls back to set 0. A
                        // default of "5" gives (EnumSet)5.
                        if ((statesTextProperty.DefaultValue as SolreTra.Tools.Garvevex.Classes.Elements.Enum) is SolreTra.Tools.Garvevex.Classes.Elements.Enum enumPropertyDefault && (enumPropertyDefault.Content.TryToInt32(out var enumSet)))
                        {
                            set = (EnumSet)(ushort)enumSet;
                        }
                        else
                        {
                            set = (EnumSet)0;
                        }
                    }
                    else
                    {
                        throw new UnexpectedClassDataException($"Cannot update StatesText-relate properties for this object. The StatesText property is expected to be an enum, but it is of type {statesTextProperty.Type}.");
                    }
                }
            }
            if (set.HasValue)
            {
                obj.UpdateStatesTextRelatedProperties(set.Value);
            }
        }
        /// <summary>
        /// Tries three sources in order. First, the object's own enum or bits property, which
        /// carries its set. Next, the class definition's SetPropertyId, read from the object's
        /// current value or else from the class default. Last, the definition's fixed Set. It
        /// returns true only when a set was found.
        /// </summary>
        public static bool TryGetEnumSetForProperty(this Object obj, AttributeSet attributeId, out EnumSet? enumSetForProperty)
        {
            if (obj.Properties[attributeId] is not null)
            {
                if (obj.Properties[attributeId].AsEnum() is not null)
                {
                    enumSetForProperty = obj.Properties[attributeId].AsEnum()?.EnumSet;
                }
                else if (obj.Properties[attributeId].AsNullableEnum() is not null)
                {
                    enumSetForProperty = obj.Properties[attributeId].AsNullableEnum()?.EnumSet;
                }
                else if (obj.Properties[attributeId].AsBits() is not null)
                {
                    enumSetForProperty = obj.Properties[attributeId].AsBits()?.EnumSet;
                }
                else if (obj.Properties[attributeId].AsNullableBits() is not null)
                {
                    enumSetForProperty = obj.Properties[attributeId].AsNullableBits()?.EnumSet;
                }
                else
                {
                    enumSetForProperty = null;
                }
                // When the object has this property, the result comes from it alone, even if it is
                // neither enum nor bits. In that case the class data is not consulted and the
                // method returns false.
                return enumSetForProperty.HasValue;
            }

            var attributeProperty = obj.Objects.Caf.ClassData.GetProperty(obj.ClassId, attributeId);
            // SetPropertyId names another property whose value selects the set, as happens when a
            // property redirects to StatesText.
            AttributeSet? setPropertyId = null;
            if (attributeProperty is not null && attributeProperty.UniqueProperty is not null)
            {
                if (attributeProperty.UniqueProperty.Property is EnumerationProperty)
                {
                    setPropertyId = (attributeProperty.UniqueProperty.Property as EnumerationProperty).SetPropertyId;
                }
                else if (attributeProperty.UniqueProperty.Property is BitsProperty)
                {
                    setPropertyId = (attributeProperty.UniqueProperty.Property as BitsProperty).SetPropertyId;
                }
            }
            if (setPropertyId.HasValue)
            {
                if (obj.Properties[setPropertyId.Value] is not null)
                {
                    if (obj.Properties[setPropertyId.Value].AsEnum() is not null)
                    {
                        // A non-nullable enum always holds a member, so this path always returns
                        // true.
                        enumSetForProperty = (EnumSet)obj.Properties[setPropertyId.Value].AsEnum().Value.Member;
                        return enumSetForProperty.HasValue;
                    }
                    if (obj.Properties[setPropertyId.Value].AsNullableEnum() is not null)
                    {
                        enumSetForProperty = null;
                        // A nullable enum with no value returns false here. It does not fall
                        // through to the class default.
                        if (obj.Properties[setPropertyId.Value].AsNullableEnum() is var temp && temp.Value.HasValue)
                        {
                            enumSetForProperty = (EnumSet)temp.Value.Value.Member;
                        }
                        return enumSetForProperty.HasValue;
                    }
                }
                // This is reached when the object lacks the set property, or has it in a type
                // other than enum or nullable enum. Only an enum default whose text parses as an
                // integer gives a result.
                var setProperty = obj.Objects.Caf.ClassData.GetProperty(obj.ClassId, setPropertyId.Value);
                if (setProperty is not null && setProperty.DefaultValue is SolreTra.Tools.Garvevex.Classes.Elements.Enum enumDefaultProperty && enumDefaultProperty.Content.TryToInt32(out var enumSet))
                {
                    enumSetForProperty = (EnumSet)(ushort)enumSet;
                    return enumSetForProperty.HasValue;
                }
            }
            else if(attributeProperty?.UniqueProperty?.Property is not null)
            {
                if (attributeProperty.UniqueProperty.Property is EnumerationProperty)
                {
                    var enumerationProperty = attributeProperty.UniqueProperty.Property as EnumerationProperty;
                    enumSetForProperty = enumerationProperty.Set;
                    return enumSetForProperty.HasValue;
                }
                else if (attributeProperty.UniqueProperty.Property is BitsProperty)
                {
                    var bitsProperty = attributeProperty.UniqueProperty.Property as BitsProperty;
                    enumSetForProperty = bitsProperty.Set;
                    return enumSetForProperty.HasValue;
                }
            }
            enumSetForProperty = null;
            return false;
        }
        /// <summary>
        /// Uses only the class definition, never the object's values. Bits properties always give
        /// false, because only an enumeration definition can redirect here.
        /// </summary>
        public static bool PropertyRedirectsToStatesText(this Object obj, AttributeSet attributeId)
        {
            var attributeProperty = obj.Objects.Caf.ClassData.GetProperty(obj.ClassId, attributeId);
            EnumerationProperty propertyAsEnumerationProperty = null;
            if (attributeProperty?.UniqueProperty is not null)
            {
                propertyAsEnumerationProperty = attributeProperty.UniqueProperty.Property as EnumerationProperty;
            }
            AttributeSet? setPropertyId = null;
            if (propertyAsEnumerationProperty is not null)
            {
                setPropertyId = propertyAsEnumerationProperty.SetPropertyId;
            }
            return setPropertyId.HasValue && setPropertyId.Value == AttributeSet.StatesText;
        }
        public static bool IsDeviceClass(this ObjectClass objectClass)
        {
            return objectClass.Category == 3;
        }
    }
}
