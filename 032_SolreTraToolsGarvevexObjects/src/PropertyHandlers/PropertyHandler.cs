using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Validations;
using AttributeSet = SolreTra.Tools.Garvevex.Constants.AttributeSet;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>Provides handling capabilities for properties with a specific set of options.</summary>
    public abstract class PropertyHandler : IValidatable
    {
        #region PROPERTIES

        /// <summary>
        /// Gets the handler for the parent property, if this property is a sub-property of another. <see ref="null" /> if this property is a root property.
        /// </summary>
        public PropertyHandler ParentHandler { get; private set; }

        /// <summary>
        /// Gets the handler for the root property, if this property is a sub-property of another. Otherwise, same as this handler.
        /// </summary>
        public PropertyHandler RootPropertyHandler
        {
            // Walks up the parent links until it reaches a handler with no parent. It returns this
            // handler when it is itself a root.
            get
            {
                var ret = this;
                while (ret.ParentHandler != null)
                    ret = ret.ParentHandler;

                return ret;
            }
        }

        private List<System.Action> WatchCallbacks { get; } = new List<System.Action>();
        private List<WatchSet> WatchSets { get; } = new List<WatchSet>();

        #endregion PROPERTIES

        #region CONSTRUCTORS

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">The parent property handler. Non-null if this handler describes a nested property.</param>
        public PropertyHandler(PropertyHandler parentHandler)
        {
            this.ParentHandler = parentHandler;
        }

        #endregion CONSTRUCTORS

        #region GET/SET

        /// <summary>
        /// Gets the specific parent object that contains this property.
        /// </summary>
        public Object GetParentObject()
        {
            // Climbs the element tree from the value container up to the enclosing Object. Every
            // handler is assumed to sit under one; otherwise the loop reaches a null parent and
            // throws.
            ObjectElement elem = (ObjectElement)ValueContainer;
            while (!(elem is Elements.Object))
            {
                elem = elem.Parent;
            }

            var containerObj = (Elements.Object)elem;
            // Throws when the object element has not been registered in the state's mapping.
            return this.State.ElementToObjectMapping[containerObj];
        }

        #endregion GET/SET

        #region OVERRIDABLES

        /// <summary>
        /// Gets the value of the element identified by this property handler using the value container and indexer of this property.
        /// </summary>
        /// <returns>The value of property.</returns>
        protected abstract object GetValue();

        /// <summary>
        /// Sets the value of the element identified by this property handler using the value container and indexer of this property.
        /// </summary>
        /// <param name="value">The new value of the property.</param>
        protected abstract void SetValue(object value);

        /// <summary>
        /// Watches this property for value changes.
        /// </summary>
        /// <param name="set">The set to hold the callback.</param>
        /// <param name="callback">The callback to call and when a property changes.</param>
        public virtual void Watch(WatchSet set, Action callback)
        {
            this.AddWatch(set, callback);
        }

        /// <summary>
        /// Gets whether this property differs from the default.
        /// </summary>
        public abstract bool IsDefault { get; }

        #endregion OVERRIDABLES

        #region WATCH

        /// <summary>
        /// The callback is added before the duplicate check. A duplicate set therefore still leaves
        /// its callback registered even though the call throws.
        /// </summary>
        protected void AddWatch(WatchSet set, Action callback)
        {
            this.WatchCallbacks.Add(callback);

            if (this.WatchSets.Contains(set))
                throw new InvalidOperationException("The given WatchSet is already watching this property.");

            this.WatchSets.Add(set);

            // The set receives a remover, so unwatching through the set removes exactly this
            // callback.
            set.Add(this, () => this.WatchCallbacks.Remove(callback));
        }

        internal void RemoveWatchSet(WatchSet set)
        {
            this.WatchSets.Remove(set);
        }

        /// <summary>
        /// Detaches every watch set. Reference handlers are also reset to default, so their
        /// reference is removed from the state.
        /// </summary>
        internal void Release()
        {
            // Unwatch may call RemoveWatchSet and change WatchSets while ForEach is enumerating
            // it.
            this.WatchSets.ForEach(w => w.Unwatch(this));

            if (this is IReferenceProperty)
                ClearToDefault();
        }

        /// <summary>
        /// The change travels up the parent chain, so watchers of an enclosing structured property
        /// also fire.
        /// </summary>
        protected void NotifyValueChanged()
        {
            this.WatchCallbacks.ForEach(c => c.Invoke());

            if (ParentHandler != null)
                ParentHandler.NotifyValueChanged();
        }

        #endregion WATCH

        #region VALUES

        /// <summary>
        /// Gets the value for this property.
        /// </summary>
        /// 
        public object Value
        {
            get { return this.GetValue(); }
            set
            {
                // The dynamic cast makes the call bind at run time to the most specific SetValue
                // overload in the subclass.
                this.SetValue((dynamic)value);
                // Watchers are notified only after SetValue returns, and even when the new value
                // equals the old one.
                NotifyValueChanged();
            }
        }

        /// <summary>
        /// Gets the current object value or a new object representing the default value for use when Value's is not set.
        /// </summary>
        /// <param name="optionalParentElement">An optional parent element for the new property element.</param>
        /// <returns>The current value element, or a default value element.</returns>
        public virtual ObjectElement GetElement(IValueParent optionalParentElement = null)
        {
            // Returns a clone of the stored element or a new default element. It never returns the
            // stored instance itself.
            ObjectElement ret;
            if (this.ValueContainer.Contains(Indexer))
            {
                ret = ((ObjectElement)ValueContainer[Indexer]).Clone(optionalParentElement?.AsObjectElement());
            }
            else
            {
                ret = GetDefaultElement(optionalParentElement);
            }

            // When a parent is given, the returned element also becomes that parent's value.
            // Callers should not attach it again.
            if (optionalParentElement != null)
                optionalParentElement.Value = (IValue)ret;

            return ret;
        }

        /// <summary>
        /// Gets the default element for this property.
        /// </summary>
        /// <param name="optionalParentElement">An optional parent element for the new property element.</param>
        public abstract ObjectElement GetDefaultElement(IValueParent optionalParentElement = null);

        /// <summary>
        /// Sets the value of this property its default.
        /// </summary>
        public abstract void ClearToDefault();

        #endregion VALUES

        #region RELEASE/PRUNE/PARENT

        /// <summary>
        /// Removes a stored value that equals the default, as an undoable step. It returns true
        /// when the value is default, even when nothing was stored or the container is not an
        /// Object.
        /// </summary>
        internal bool Prune()
        {
            if (this.IsDefault)
            {
                if (ValueContainer is Elements.Object obj && ValueContainer.Contains(Indexer))
                {
                    var previous = this.ValueContainer[Indexer];
                    // The removed element is captured first, so undo can put the same instance
                    // back at the same indexer.
                    State.UndoRedo.Do(new Undoable(State, () => ValueContainer.Delete(Indexer), () => ValueContainer[Indexer] = previous, "undoredo.prune", Indexer));
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// A nested handler writes into its root's element. The root is set to its default first,
        /// so that element exists.
        /// </summary>
        internal void EnsureRootElementIsPresent()
        {
            var root = RootPropertyHandler;
            if (!ReferenceEquals(root, this) && !root.ValueContainer.Contains(root.Indexer))
            {
                root.ClearToDefault();
            }
        }

        /// <summary>
        /// Unregisters this property from the state.
        /// </summary>
        protected internal virtual void Unregister()
        {
            this.ParentHandler = null;
        }

        #endregion RELEASE/PRUNE/PARENT

        #region VALIDATION

        /// <summary>
        /// Gets the description of this property, taken from the class data.
        /// </summary>
        public Classes.Elements.IProperty Property { get; protected set; }

        /// <summary>
        /// The value container that holds this value.
        /// </summary>
        protected IValueContainer ValueContainer { get; set; }

        /// <summary>
        /// Gets the indexer associated with this property.
        /// </summary>
        public virtual int Indexer { get; internal set; }

        /// <summary>
        /// Gets the state of this property.
        /// </summary>
        protected Global.State State { get; set; }

        /// <summary>
        /// Validates the type of the value of this handler. The implementation of this method should avoid
        /// validating the value itself.
        /// </summary>
        /// <returns>A list of failures determined for the data type of the element.</returns>
        protected abstract List<Failure> ValidateDataType();

        /// <summary>
        /// Validates the value of this property.
        /// </summary>
        /// <returns>A list of failures determined for this validatable.</returns>
        public List<Failure> Validate()
        {
            var ret = new List<Failure>();

            // Inside an Object, the data type is checked only when class data marks the property
            // configurable. A null Configurable skips the check.
            if (this.ValueContainer is Elements.Object)
            {
                Object obj = GetParentObject();
                // Assumes the indexer of a top-level property is also its AttributeSet id in the
                // class data.
                var pro = this.State.ClassData.GetProperty(obj.Class.Id.Value, ((AttributeSet)this.Indexer));
                if (pro.Configurable != null)
                {
                    if (pro.Configurable.Value)
                    {
                        ret.AddRange(this.ValidateDataType());
                    }
                }
            }
            else
            {
                // Nested values are always type-checked.
                ret.AddRange(this.ValidateDataType());
            }

            // this is here because we only want to validate properties that are within objects and not values
            if (this.ValueContainer is Elements.Object)
            {
                // The external callback runs only for properties stored directly on an object,
                // whether or not the data-type check was skipped.
                ret.AddRange(State.PropertyValidationCallback(this, ((AttributeSet)this.Indexer)));
            }

            return ret;
        }

        #endregion VALIDATION

        #region COERCION METHODS

        /// <summary>
        /// Installs a new node as the current value of this property. An exception is thrown if the node will not convert to
        /// an IValue interface.
        /// </summary>
        /// <param name="valueNode">The node that will be converted to an IValue interface and assigned to this property.</param>
        public void SetElement(DomNode valueNode)
        {
            // The factory result is created without a parent. The cast yields null when the node
            // does not map to an IValue.
            IValue val = State.ObjectFactory.Create(null, valueNode, State) as IValue;
            if (val == null)
                throw new FormatException("The given node could not be converted to an IValue.");

            SetElement(val);
        }

        /// <summary>
        /// Gets the type identifier of this handler.
        /// </summary>
        public virtual PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Custom;

        /// <summary>
        /// Gets the type identifier of this handler as text, for messages.
        /// </summary>
        public string GetTypeAsString() => HandlerType.ToString();

        /// <summary>
        /// Installs a new object as the current value of this property.
        /// </summary>
        /// <param name="value">The value to assign to this property.</param>
        public abstract void SetElement(IValue value);

        #endregion COERCION METHODS
        #region COERCION METHODS

        /// <summary>
        /// Converts this PropertyHandler to a DatePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A DatePropertyHandler.</returns>
        public virtual DatePropertyHandler AsDate()
        {
            return this as DatePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a TimePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A TimePropertyHandler.</returns>
        public virtual TimePropertyHandler AsTime()
        {
            return this as TimePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a BooleanPropertyHandler, without creating a new object.
        /// </summary>
        /// <remarks>
        /// When a property's type has been converted from 'Bits' to 'Boolean' (a profile version change), written
        /// values have the values C="BitNumeric", instead of C="Bits". This method and its overrides handles such situations.
        /// </remarks>
        /// <returns>A BooleanPropertyHandler.</returns>
        public virtual BooleanPropertyHandler AsBoolean()
        {
            // Numeric handlers are sent on to their own conversions, which can reinterpret a
            // stored number as this kind.
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsBoolean();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsBoolean();
            }

            return this as BooleanPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a EnumerationPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A EnumerationPropertyHandler.</returns>
        public virtual EnumerationPropertyHandler AsEnum()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsEnum();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsEnum();
            }

            return this as EnumerationPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a FloatPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A FloatPropertyHandler.</returns>
        public virtual FloatPropertyHandler AsFloat()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsFloat();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsFloat();
            }

            return this as FloatPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a DoublePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A DoublePropertyHandler.</returns>
        public virtual DoublePropertyHandler AsDouble()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsDouble();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsDouble();
            }

            return this as DoublePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a HexBinaryPropertyHandler, without creating a new object.
        /// </summary>
        /// <remarks>
        /// When a property's type has been converted from 'Bits' to 'HexBinary' (a profile version change), written
        /// values have the values C="BitNumeric", instead of C="Bits". This method and its overrides handles such situations.
        /// </remarks>
        /// <returns>A HexBinaryPropertyHandler.</returns>
        public virtual HexBinaryPropertyHandler AsHexBinary()
        {
            return this as HexBinaryPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a ShortPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A ShortPropertyHandler.</returns>
        public virtual ShortPropertyHandler AsShort()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsShort();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsShort();
            }

            return this as ShortPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a StringPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A StringPropertyHandler.</returns>
        public virtual StringPropertyHandler AsString()
        {
            return this as StringPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a UnsignedBytePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A UnsignedBytePropertyHandler.</returns>
        public virtual UnsignedBytePropertyHandler AsUnsignedByte()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsUnsignedByte();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsUnsignedByte();
            }

            return this as UnsignedBytePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a UnsignedLongPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A UnsignedLongPropertyHandler.</returns>
        public virtual UnsignedLongPropertyHandler AsUnsignedLong()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsUnsignedLong();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsUnsignedLong();
            }

            return this as UnsignedLongPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a UnsignedShortPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A UnsignedShortPropertyHandler.</returns>
        public virtual UnsignedShortPropertyHandler AsUnsignedShort()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsUnsignedShort();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsUnsignedShort();
            }

            return this as UnsignedShortPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a LongPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A LongPropertyHandler.</returns>
        public virtual LongPropertyHandler AsLong()
        {
            if (this is NumericPropertyHandler)
            {
                return (this.AsNumeric()).AsLong();
            }
            else if (this is NullableNumericPropertyHandler)
            {
                return (this.AsNullableNumeric()).AsLong();
            }

            return this as LongPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a BACoidPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A BACoidPropertyHandler.</returns>
        public virtual BACoidPropertyHandler AsBACoid()
        {
            return this as BACoidPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a ArrayPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A ArrayPropertyHandler.</returns>
        public virtual ArrayPropertyHandler AsArray()
        {
            return this as ArrayPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a ListOfPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A ListOfPropertyHandler.</returns>
        public virtual ListOfPropertyHandler AsListOf()
        {
            return this as ListOfPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a ListPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A ListPropertyHandler.</returns>
        public virtual ListPropertyHandler AsList()
        {
            return this as ListPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a StructPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A StructPropertyHandler.</returns>
        public virtual StructPropertyHandler AsStruct()
        {
            return this as StructPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NumericPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NumericPropertyHandler.</returns>
        public virtual NumericPropertyHandler AsNumeric()
        {
            return this as NumericPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a BitsPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A BitsPropertyHandler.</returns>
        public virtual BitsPropertyHandler AsBits()
        {
            return this as BitsPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a ObjectReferencePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A ObjectReferencePropertyHandler.</returns>
        public virtual ObjectReferencePropertyHandler AsObjectReference()
        {
            return this as ObjectReferencePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a AttributeReferencePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A AttributeReferencePropertyHandler.</returns>
        public virtual AttributeReferencePropertyHandler AsAttributeReference()
        {
            return this as AttributeReferencePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a OIdPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A OIdPropertyHandler.</returns>
        public virtual OIdPropertyHandler AsOId()
        {
            return this as OIdPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableDatePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableDatePropertyHandler.</returns>
        public virtual NullableDatePropertyHandler AsNullableDate()
        {
            return this as NullableDatePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableTimePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableTimePropertyHandler.</returns>
        public virtual NullableTimePropertyHandler AsNullableTime()
        {
            return this as NullableTimePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableBooleanPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableBooleanPropertyHandler.</returns>
        public virtual NullableBooleanPropertyHandler AsNullableBoolean()
        {
            return this as NullableBooleanPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableEnumerationPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableEnumerationPropertyHandler.</returns>
        public virtual NullableEnumerationPropertyHandler AsNullableEnum()
        {
            return this as NullableEnumerationPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableFloatPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableFloatPropertyHandler.</returns>
        public virtual NullableFloatPropertyHandler AsNullableFloat()
        {
            return this as NullableFloatPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableDoublePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableDoublePropertyHandler.</returns>
        public virtual NullableDoublePropertyHandler AsNullableDouble()
        {
            return this as NullableDoublePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableHexBinaryPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableHexBinaryPropertyHandler.</returns>
        public virtual NullableHexBinaryPropertyHandler AsNullableHexBinary()
        {
            return this as NullableHexBinaryPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableShortPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableShortPropertyHandler.</returns>
        public virtual NullableShortPropertyHandler AsNullableShort()
        {
            return this as NullableShortPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableStringPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableStringPropertyHandler.</returns>
        public virtual NullableStringPropertyHandler AsNullableString()
        {
            return this as NullableStringPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableUnsignedBytePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableUnsignedBytePropertyHandler.</returns>
        public virtual NullableUnsignedBytePropertyHandler AsNullableUnsignedByte()
        {
            return this as NullableUnsignedBytePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableUnsignedLongPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableUnsignedLongPropertyHandler.</returns>
        public virtual NullableUnsignedLongPropertyHandler AsNullableUnsignedLong()
        {
            return this as NullableUnsignedLongPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableUnsignedShortPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableUnsignedShortPropertyHandler.</returns>
        public virtual NullableUnsignedShortPropertyHandler AsNullableUnsignedShort()
        {
            return this as NullableUnsignedShortPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableLongPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableLongPropertyHandler.</returns>
        public virtual NullableLongPropertyHandler AsNullableLong()
        {
            return this as NullableLongPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableBACoidPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableBACoidPropertyHandler.</returns>
        public virtual NullableBACoidPropertyHandler AsNullableBACoid()
        {
            return this as NullableBACoidPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableNumericPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableNumericPropertyHandler.</returns>
        public virtual NullableNumericPropertyHandler AsNullableNumeric()
        {
            return this as NullableNumericPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableBitsPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableBitsPropertyHandler.</returns>
        public virtual NullableBitsPropertyHandler AsNullableBits()
        {
            return this as NullableBitsPropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableObjectReferencePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableObjectReferencePropertyHandler.</returns>
        public virtual NullableObjectReferencePropertyHandler AsNullableObjectReference()
        {
            return this as NullableObjectReferencePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableAttributeReferencePropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableAttributeReferencePropertyHandler.</returns>
        public virtual NullableAttributeReferencePropertyHandler AsNullableAttributeReference()
        {
            return this as NullableAttributeReferencePropertyHandler;
        }

        /// <summary>
        /// Converts this PropertyHandler to a NullableOIdPropertyHandler, without creating a new object.
        /// </summary>
        /// <returns>A NullableOIdPropertyHandler.</returns>
        public virtual NullableOIdPropertyHandler AsNullableOId()
        {
            return this as NullableOIdPropertyHandler;
        }

        #endregion COERCION METHODS
    }
}
