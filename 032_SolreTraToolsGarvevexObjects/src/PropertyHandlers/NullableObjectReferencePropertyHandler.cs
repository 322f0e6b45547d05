using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

// ReSharper disable HeapView.BoxingAllocation

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    // Note - A list of ObjRefs is represented in XML as multiple SomeObjRef elements, not as a SomeObjRefList container.

    public class NullableObjectReferencePropertyHandler : NullableGenericPropertyHandler<ObjectReference?, Elements.ObjectReference, ObjectReferenceProperty>, IReferenceProperty
    {
        private static readonly DomName DeviceBacOidAttributeName = DomNamespace.None.GetName("devBACoid");
        private static readonly DomName BacOidAttributeName = DomNamespace.None.GetName("BACoid");
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");

        // -------------------------------------------------------------------------
        // PropertyHandlers
        // -------------------------------------------------------------------------

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableObjectReferencePropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="indexer">The indexer.</param>
        /// <param name="state">The state.</param>
        /// <exception cref="ArgumentNullException">
        /// parentHandler
        /// or
        /// property
        /// or
        /// objectValue
        /// or
        /// state
        /// </exception>
        /// <exception cref="ArgumentOutOfRangeException">indexer</exception>
        public NullableObjectReferencePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, _ => default, state)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableObjectReferencePropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="indexer">The indexer.</param>
        /// <param name="state">The state.</param>
        public NullableObjectReferencePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => default, state)
        { }

        #endregion

        /// Gets the type of the handler.
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Array | PropertyHandlerTypes.Date | PropertyHandlerTypes.UnsignedShort;


        // -------------------------------------------------------------------------
        // BaseElementHandler
        // -------------------------------------------------------------------------

        /// <summary>
        /// Creates a 'normal' element to replace the default element.
        /// </summary>
        /// <param name="parentContainer">The parent container.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        protected override Elements.ObjectReference CreateElement(IValueParent parentContainer, ObjectReference? value)
        {
            // The element is built detached when there is no parent container. Its state is
            // restored before it is attached, so the parent only ever receives a fully populated
            // element.
            var element = new Elements.ObjectReference(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(element);

            // Attaching replaces the parent's current value with the new element.
            if (parentContainer != null)
                parentContainer.Value = element;

            return element;
        }

        /// <summary>
        /// Converts an element to a value.
        /// </summary>
        protected override ObjectReference? ElementToValue(ObjectElementWithContent content)
        {
            // A BACoid attribute takes precedence over element content. Adding devBACoid alongside
            // it makes the reference external, as a device plus an object within that device.
            if (content.Attributes.TryGetValue(BacOidAttributeName, out var bac))
            {
                // BACooid format is Item:Instance
                if (content.Attributes.TryGetValue(DeviceBacOidAttributeName, out var dev))
                    return new ObjectReference(BACoid.ParseColonSeparatedBACoid(dev), BACoid.ParseColonSeparatedBACoid(bac));
                else
                    return new ObjectReference(BACoid.ParseColonSeparatedBACoid(bac));
            }
            else if (!content.Null)
            {
                // No BACoid
                // assuming that this is a network object reference, in ObjectReference.FullyQualifiedFormatRegex 
                return new ObjectReference(content.Content);
            }
            else
            {
                // Null content
                return default;
            }
        }

        /// <summary>
        /// Converts a value to an element state.
        /// </summary>
        /// <param name="value">The value.</param>
        protected override ElementState ValueToElementState(ObjectReference? value)
        {
            // Each branch writes one of three forms. A fully qualified reference becomes element
            // content with no attributes. A BACoid becomes a single attribute with empty content.
            // An external BACoid becomes two attributes. A null value or any other format gives an
            // empty null element.
            if (value?.Reference.Format == ReferenceFormat.FullyQualified)
                return new ElementState(value?.Reference.AsFullyQualifiedReference().Value);

            else if (value?.Reference.Format == ReferenceFormat.BACoid)
            {
                // The null check in the condition above guarantees Value exists here, so the
                // nullable can be unwrapped directly.
                var bacOid = value.Value.Reference.AsBACoidReference().Value;
                // The attribute text is "Id:Instance", with the Id enum written as its integer and
                // formatted with the invariant culture. For example, Id 2 with instance 15 gives
                // "2:15". ElementToValue reads this same colon-separated form back.
                var attributes = new[]
                {
                    new KeyValuePair<DomName, string>(BacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)bacOid.Id, bacOid.Instance))
                };
                return new ElementState(null, attributes);
            }
            else if (value?.Reference.Format == ReferenceFormat.ExternalBACoid)
            {
                // The device goes in devBACoid and the object goes in BACoid. Both use the
                // "Id:Instance" form, so ElementToValue rebuilds a two-part reference.
                var extOid = value.Value.Reference.AsExternalBACoidReference().Device;
                var @object = value.Value.Reference.AsExternalBACoidReference().Object;
                var attributes = new[]
                    {
                        new KeyValuePair<DomName, string>(DeviceBacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)extOid.Id, extOid.Instance)),
                        new KeyValuePair<DomName, string>(BacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)@object.Id, @object.Instance))
                    };
                return new ElementState(null, attributes);
            }
            else
                return new ElementState((string)null);
        }

        /// <summary>
        /// Returns warnings only and never blocks. A null value or an empty reference string
        /// produces no failures.
        /// </summary>
        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();
            if (Value == null)
                return failures;

            var objRefProp = Property;
            var obj = GetParentObject();
            // The text form of the reference is compared by exact string equality against the
            // object-name content of each sibling object.
            var refer = Value.ToString();
            if (string.IsNullOrEmpty(refer))
                return failures;

            // Get ClassID (which might be a class set) for the referenced object.
            var attributes = (obj.Element.Parent as Elements.Objects).Items.Where(o => o.Contains(AttributeSet.OBJECT_NAME) && (o[AttributeSet.OBJECT_NAME] as Elements.String).Content == refer).FirstOrDefault()?.Attributes;
            var classDataText = attributes?[ClassIdAttributeName];
            // It should be a string literal of an integer.
            var referencedClass = classDataText == null ? null : (ClassSet?)classDataText.ToInt32(ParseFailureHandlingOptions.Exception);
            // A null class means no sibling object had this name, or the matching object had no
            // classid.
            if (referencedClass == null) // If ClassId could not be found for the object reference.
            {
                var failure = new Failure("failure.objref.ref.not.found", Severity.Warning, State.Strings, this, refer);
                failures.Add(failure);
            }
            // If the referenced CLASS (including potential class sets) is not in the Property's list of allowed classes.
            var propClasses = objRefProp.Classes;
            // This check runs even when the class is unknown. A null class matches no Id, so an
            // unfound reference also triggers this warning whenever the property lists allowed
            // classes. No class list means any class is accepted.
            if (propClasses != null && propClasses.Where(c => c.Id == referencedClass).FirstOrDefault() == null)
            {
                var failure = new Failure("failure.objref.not.in.list", Severity.Warning, State.Strings, this, referencedClass);
                failures.Add(failure);
            }

            return failures;
        }

        /// <summary>
        /// Gets the reference value.
        /// </summary>
        public Reference GetReferenceValue() => Value?.Reference;

        /// <summary>
        /// Updates the reference.
        /// </summary>
        /// <param name="value">The value.</param>
        public void UpdateReference(Reference value)
        {
            // Setting a null reference clears the value. Otherwise the reference is wrapped in a
            // new ObjectReference, and any change notification comes from the Value setter.
            if (value == null)
                Value = default;
            else
                Value = new ObjectReference(value);
        }

        protected override void NotifyReferenceChanged(ObjectReference? previousValue)
        {
            // Passes the old reference so State can move its index entry from the previous target
            // to the new one.
            State.NotifyReferencePropertyHandlerValueChanged(this, previousValue?.Reference);
        }

        protected internal override void Unregister()
        {
            // Base cleanup runs first. Then State drops this handler under its current reference,
            // so the same key that was registered is removed.
            base.Unregister();

            State.UnregisterPropertyHandler(this, Value?.Reference);
        }
    }

    /// <summary>
    /// Handles object ids stored as unsigned 16-bit instance numbers. It has no class-data
    /// property, so the property argument must be null.
    /// </summary>
    public class NullableOIdPropertyHandler : NullableGenericPropertyHandler<OId?, Elements.OId, VoidProperty>
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableOIdPropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="indexer">The indexer.</param>
        /// <param name="state">The state.</param>
        /// <exception cref="ArgumentException">Argument property must be null.;property</exception>
        /// <exception cref="ArgumentNullException">
        /// parentHandler
        /// or
        /// objectValue
        /// or
        /// state
        /// </exception>
        /// <exception cref="ArgumentOutOfRangeException">indexer</exception>
        public NullableOIdPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state)
            : base(parentHandler, null, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.OId>() is Classes.Elements.OId oid ? new OId(oid.Content.ToUInt16(ParseFailureHandlingOptions.Exception)) : default(OId?), state)
        {
            // The base constructor receives a null property no matter what is passed, so a
            // non-null argument is rejected here rather than silently ignored.
            ExceptionHandlingExtensions.ThrowOnNotNull(property, () => new ArgumentException($"Argument {nameof(property)} must be null.", nameof(property)));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableOIdPropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="indexer">The indexer.</param>
        /// <param name="state">The state.</param>
        /// <exception cref="ArgumentException">Argument property must be null.;property</exception>
        /// <exception cref="ArgumentNullException">
        /// parentHandler
        /// or
        /// objectValue
        /// or
        /// state
        /// </exception>
        /// <exception cref="ArgumentOutOfRangeException">indexer</exception>
        public NullableOIdPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, null, indexer, objectValue, _ => default, state)
        {
            ExceptionHandlingExtensions.ThrowOnNotNull(property, () => new ArgumentException($"Argument {nameof(property)} must be null.", nameof(property)));
        }

        #endregion



        /// Gets the type of the handler.
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.Array | PropertyHandlerTypes.Date | PropertyHandlerTypes.UnsignedShort;


        // -------------------------------------------------------------------------
        // BaseElementHandler
        // -------------------------------------------------------------------------

        /// <summary>
        /// Creates a 'normal' element to replace the default element.
        /// </summary>
        /// <param name="parentContainer">The parent container.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        protected override Elements.OId CreateElement(IValueParent parentContainer, OId? value)
        {
            var element = new Elements.OId(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(element);

            if (parentContainer != null)
                parentContainer.Value = element;

            return element;
        }

        protected override ElementState ValueToElementState(OId? value)
        {
            // A null OId gives null content, which produces a null element. Otherwise the instance
            // is written as decimal text.
            return new ElementState(value?.Instance.AsString());
        }

        protected override OId? ElementToValue(ObjectElementWithContent content)
        {
            // The content must parse as a 16-bit unsigned number. For example, "70000" throws
            // instead of wrapping.
            if (!content.Null)
                return new OId(content.Content.ToUInt16(ParseFailureHandlingOptions.Exception));
            else
                return default;
        }

        protected override List<Failure> ValidateDataType()
        {
            // An OId has no class-data limits, so there is nothing to validate.
            return new List<Failure>();
        }
    }

    /// <summary>
    /// Handles nullable 16-bit signed integers. Range checks are left to the integer base class.
    /// </summary>
    public class NullableShortPropertyHandler : NullableGenericIntegerPropertyHandler<short?, Elements.Short>
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableShortPropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="indexer">The indexer.</param>
        /// <param name="state">The state.</param>
        /// <exception cref="ArgumentNullException">
        /// parentHandler
        /// or
        /// property
        /// or
        /// objectValue
        /// or
        /// state
        /// </exception>
        /// <exception cref="ArgumentNullException">property</exception>
        /// <exception cref="ArgumentOutOfRangeException">indexer</exception>
        public NullableShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => default, state)
        { }

        public NullableShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.Short>() is { } element ? element.Content.ToInt16() : default(short?), state)
        { }

        #endregion

        /// Gets the type of the handler.
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Array | PropertyHandlerTypes.ListOf;


        // -------------------------------------------------------------------------
        // BaseElementHandler
        // -------------------------------------------------------------------------

        protected override Elements.Short CreateElement(IValueParent parentContainer, short? value)
        {
            var element = new Elements.Short(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(element);

            if (parentContainer != null)
                parentContainer.Value = element;

            return element;
        }

        protected override ElementState ValueToElementState(short? value)
        {
            return new ElementState(value?.AsString());
        }

        protected override short? ElementToValue(ObjectElementWithContent content)
        {
            // Content outside -32768..32767, or non-numeric content, throws rather than being
            // clamped.
            if (!content.Null)
                return content.Content.ToInt16(ParseFailureHandlingOptions.Exception);
            else
                return default;
        }
    }

    /// <summary>
    /// Handles nullable text. A null element maps to null, while an empty element with non-null
    /// content maps to its content.
    /// </summary>
    public class NullableStringPropertyHandler : NullableGenericPropertyHandler<string, Elements.String, StringProperty>
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableStringPropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="indexer">The indexer.</param>
        /// <exception cref="ArgumentNullException">
        /// parentHandler
        /// or
        /// property
        /// or
        /// objectValue
        /// or
        /// state
        /// </exception>
        ///
        /// <exception cref="ArgumentNullException">property</exception>
        /// <exception cref="ArgumentOutOfRangeException">indexer</exception>
        public NullableStringPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.String>()?.Content, state)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="NullableStringPropertyHandler" /> class.
        /// </summary>
        /// <param name="parentHandler">The parent handler.</param>
        /// <param name="property">The property.</param>
        /// <param name="objectValue">The object value.</param>
        /// <param name="indexer">The indexer.</param>
        /// <exception cref="ArgumentNullException">
        /// parentHandler
        /// or
        /// property
        /// or
        /// objectValue
        /// or
        /// state
        /// </exception>
        /// <exception cref="ArgumentNullException">property</exception>
        /// <exception cref="ArgumentOutOfRangeException">indexer</exception>
        public NullableStringPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => default, state)
        { }

        #endregion

        /// Gets the type of the handler.
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.Array | PropertyHandlerTypes.ListOf;


        // -------------------------------------------------------------------------
        // BaseElementHandler
        // -------------------------------------------------------------------------

        /// <summary>
        /// Creates a 'normal' element to replace the default element.
        /// </summary>
        /// <param name="parentContainer">The parent container.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        protected override Elements.String CreateElement(IValueParent parentContainer, string value)
        {
            var element = new Elements.String(parentContainer?.AsObjectElement(), State);
            ValueToElementState(value).Restore(element);

            if (parentContainer != null)
                parentContainer.Value = element;

            return element;
        }

        protected override ElementState ValueToElementState(string value)
        {
            return new ElementState(value);
        }

        protected override string ElementToValue(ObjectElementWithContent content)
        {
            // A null element gives null, keeping it distinct from whatever content text the
            // element holds.
            return (!content.Null) ? content.Content : null;
        }

        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();
            // A string handler needs its StringProperty to know the size limit. Without it,
            // validation throws rather than returning failures.
            var stringProp = Property ?? throw new Exception("Missing expected stringProp element in class data.");

            // A null Size means there is no limit. The limit is compared with the .NET string
            // Length, counted in UTF-16 code units. For example, Size 8 with a 10-character value
            // produces a warning.
            if (Value != null && stringProp.Size != null && stringProp.Size < Value.Length)
            {
                var failure = new Failure("failure.size.exceeded", Severity.Warning, State.Strings, this, stringProp.Size, Value.Length);
                // The truncation runs only when the suggestion is applied. It cuts the value read
                // at that moment to Size characters. The last argument is the preview text,
                // computed now.
                failure.AddSuggestions(new Suggestion("suggestion.size.truncate", State.Strings, () => Value = Value.Substring(0, stringProp.Size.Value), stringProp.Size, Value.Substring(0, (int)stringProp.Size)));
                failures.Add(failure);
            }

            return failures;
        }
    }
}
