using System;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Validations;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A generic property handler for classes that extend a custom data element.
    /// Custom data classes provide a wrapper of current Garvevex 
    /// data types including but not limited to long, strings, hex datatypes and dates with formats.
    /// </summary>
    /// <typeparam name="T">The type of value that the handler allows control over.</typeparam>
    /// <typeparam name="TObjectElementValue">The element that the property handler stores within.</typeparam>
    /// <typeparam name="TPropertyElement">The class information for the property that the property handler stores.</typeparam>
    public abstract class NullableGenericPropertyHandler<T, TObjectElementValue, TPropertyElement> : PropertyHandlerWithClassData<TPropertyElement> 
        where TObjectElementValue : ObjectElement, IValue where TPropertyElement : IProperty
    {
        #region Abstract Methods

        /// <summary>
        /// A method to create an element of type <see cref="TObjectElementValue"/> given a value.
        /// </summary>
        /// <param name="parentContainer">The element that should be assigned as the parent to the new element.</param>
        /// <param name="value">The value to set within the new element.</param>
        /// <returns>A new element of type <see cref="TObjectElementValue"/>.</returns>
        protected abstract TObjectElementValue CreateElement(IValueParent parentContainer, T value);

        /// <summary>
        /// Converts the given value to an element state.
        /// </summary>
        /// <param name="value">The value to convert.</param>
        /// <returns>A new element state.</returns>
        protected abstract ElementState ValueToElementState(T value);

        /// <summary>
        /// Converts the current element's content to the custom data type.
        /// </summary>
        /// <param name="content">The element that the property handler is bound to.</param>
        /// <returns>The current value of the property.</returns>
        protected abstract T ElementToValue(ObjectElementWithContent content);

        #endregion

        #region Properties

        /// <summary>
        /// Gets the current property's default value.
        /// </summary>
        protected T Default => DefaultValueFunc(Indexer);

        /// <summary>
        /// A function that returns the default value based on the current index.
        /// </summary>
        private Func<int, T> DefaultValueFunc { get; }

        #endregion

        #region Property Handling

        /// <summary>
        /// Gets the current value of the property.
        /// </summary>
        public T Value
        {
            get { return Get(); }
            set { Set(value); }
        }

        /// <summary>
        /// Indicates whether the data element is set to the default value.
        /// </summary>
        public override bool IsDefault
        {
            get
            {
                // With no element stored at this index, the property reads as its default, so this
                // is true even when the default itself is null.
                if (ValueContainer.Contains(Indexer) == false) return true;

                // A stored element whose Null flag is set reads as default(T), so it counts as
                // default only when the default is also null.
                return Equals(Value, Default);
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Constructs a new handler, or initializes a new data element if the value container doesn't already contain one.
        /// </summary>
        /// <param name="parentHandler">The parent handler, should be null for property based handlers.</param>
        /// <param name="property">The class data that the property handler uses.</param>
        /// <param name="indexer">The index of the event that the property handler represents.</param>
        /// <param name="valueContainer">The element that the property handler stores its underlying element within.</param>
        /// <param name="defaultValueFunc">
        /// A function that returns the default value of the given property based on the current index.
        /// </param>
        /// <param name="state">The global state shared between all property handlers for the current module.</param>
        protected NullableGenericPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, Func<int, T> defaultValueFunc, State state) : base(parentHandler)
        {
            Indexer = indexer;
            State = state;
            ValueContainer = valueContainer;

            Property = (TPropertyElement) property;
            DefaultValueFunc = defaultValueFunc.ThrowOnNullArgument(nameof(defaultValueFunc));

            //See if the container is missing a value or if the element is null.
            if (valueContainer.Contains(Indexer) == false || valueContainer[Indexer] == null)
            {
                // Creating the initial default element is kept out of the undo history, so opening
                // a handler never leaves an undo step behind.
                state.UndoRedo.IgnoreSection(SetToDefault);
                return;
            }

            // Reference properties are told their current value once on construction, passing the
            // value read from the element rather than a true previous value.
            if (valueContainer[Indexer] is IReferenceElement) NotifyReferenceChanged(Value);
        }

        #endregion

        #region Value Logic

        protected override object GetValue()
        {
            return Get();
        }

        protected override void SetValue(dynamic value)
        {
            Set(value);
        }

        /// <summary>
        /// A helper method to retrieve the custom data type from the underlying element.
        /// </summary>
        /// <returns>The custom data type value.</returns>
        protected T Get()
        {
            if (ValueContainer.Contains(Indexer) && ValueContainer[Indexer] != null)
            {
                ObjectElementWithContent container = (ObjectElementWithContent) ValueContainer[Indexer];
                //the hex data handler is assigned to the string classes. SO we need to verify that we support the value type we received.
                var names = State.ObjectFactory.GetElementNames<TObjectElementValue>();
                // Element names come from the object factory for TObjectElementValue, so a
                // container holding another element kind fails loudly here instead of being parsed
                // as the wrong type.
                if (names.Contains(container.ElementName) == false)
                    throw new InvalidOperationException(
                        $"The current element content type, {container.ElementName}, is not supported by this property handler. " +
                        "If trying to access a value via a nullable numeric property handler, check the NumericHandlerType property.");
                // Null is checked before ElementToValue, so subclasses never parse the content of
                // an element that is flagged null.
                if (container.Null) return default(T);
                return ElementToValue(container);
            }

            // An empty or null slot falls back to the per-index default without creating an
            // element.
            return Default;
        }

        #endregion

        #region Standard Methods

        public override ObjectElement GetDefaultElement(IValueParent optionalParentElement = null)
        {
            return CreateElement(optionalParentElement, Default) as ObjectElement;
        }

        public override void ClearToDefault()
        {
            SetToDefault();
        }

        public override void SetElement(IValue value)
        {
            Value = ElementToValue(value as ObjectElementWithContent);
        }
        #endregion

        #region Undo/Redo Setter        

        /// <summary>
        /// A helper method to set the underlying element, based on the type of value parameter provided.
        /// </summary>
        /// <param name="value">The new value to assign to the container.</param>
        protected void Set(T value)
        {
            // Default is read once so that every comparison in this call uses the same value for
            // the current index.
            T myDefault = Default;

            bool valueIsNull = value == null;
            bool defaultIsNull = myDefault == null;
            bool canPruneNullValue = false;
            bool canPruneValue = false;

            //First boolean check to see if we can prune the value.
            if (ValueContainer.PruneOnDefault)
            {
                // Pruning only happens when the container allows it; otherwise an element equal to
                // the default is still written out explicitly.
                if (valueIsNull && defaultIsNull)
                {
                    canPruneNullValue = true;
                }
                else if (Equals(value, myDefault))
                {
                    //Can prune, we want to delete the element altogether since we have a default value to go by.
                    canPruneValue = true;
                }
            }

            // Either kind of prune lets the element be deleted; only the null case also decides
            // the null branch below.
            bool caPruneValue = canPruneValue || canPruneNullValue;

            SetKnowingIfValueCanBePruned(value, valueIsNull, canPruneNullValue, caPruneValue);
        }

        private void SetToDefault()
        {
            T myDefault = Default;

            bool defaultIsNull = myDefault == null;
            // Resetting to a null default can delete the element when the container prunes on
            // default.
            bool canPruneNullValue = ValueContainer.PruneOnDefault && defaultIsNull;

            // This reduces to PruneOnDefault: when pruning is allowed, a reset always deletes the
            // element instead of writing the default into it.
            bool canPruneValue = ValueContainer.PruneOnDefault && !canPruneNullValue || canPruneNullValue;

            SetKnowingIfValueCanBePruned(myDefault, defaultIsNull, canPruneNullValue, canPruneValue);
        }

        private void SetKnowingIfValueCanBePruned(T value, bool valueIsNull, bool canPruneNullValue, bool caPruneValue)
        {
            bool containsIndex = ValueContainer.Contains(Indexer) && ValueContainer[Indexer] != null;
            // The exact type is compared, so a subclass of TObjectElementValue stored here is
            // replaced rather than updated in place.
            bool elementIsTheSameType = containsIndex && ValueContainer[Indexer].GetType() == typeof(TObjectElementValue);

            #region Reference Changed

            T previousValue = default(T);
            // The old value is captured before any change so reference listeners get the value
            // being replaced.
            if (this is IReferenceProperty) previousValue = Value;

            #endregion

            if (valueIsNull)
            {
                if (containsIndex)
                {
                    IValue previous = ValueContainer[Indexer];
                    ObjectElementWithContent previouscontent = previous as ObjectElementWithContent;

                    // A null value on a null default removes the element entirely; undo puts the
                    // same element instance back.
                    if (previouscontent.Null == false && canPruneNullValue)
                    {
                        //Special Case
                        State.UndoRedo.Do(new Undoable(State, () =>
                        {
                            ValueContainer.Delete(Indexer);
                            NotifyValueChanged();
                        }, () =>
                        {
                            ValueContainer[Indexer] = previous;
                            NotifyValueChanged();
                        }, "undoredo.set.property.id.to.null", Indexer));
                    }
                    else if (previouscontent.Null == false)
                    {
                        // Content and the Null flag are copied before the change so undo can
                        // restore them on whichever element sits at the index then.
                        string previousContent = previouscontent.Content;
                        bool previousNull = previouscontent.Null;

                        State.UndoRedo.Do(new Undoable(State, () =>
                        {
                            ((ObjectElementWithContent)ValueContainer[Indexer]).Null = true;
                            ((ObjectElementWithContent)ValueContainer[Indexer]).Content = null;
                            NotifyValueChanged();
                        }, () =>
                        {
                            ((ObjectElementWithContent)ValueContainer[Indexer]).Null = previousNull;
                            ((ObjectElementWithContent)ValueContainer[Indexer]).Content = previousContent;
                            NotifyValueChanged();
                        }, "undoredo.set.property.id.to.null", Indexer));
                    }
                }
                else if (canPruneNullValue == false)
                {
                    State.UndoRedo.Do(new Undoable(State, () =>
                    {
                        IValueParent parent = ValueContainer.CreateValueParent(Indexer);
                        TObjectElementValue element = CreateElement(parent, value);
                        ValueContainer[Indexer] = element;
                        NotifyValueChanged();
                    }, () =>
                    {
                        ValueContainer.Delete(Indexer);
                        NotifyValueChanged();
                    }, "undoredo.set.property.id.to.null", Indexer));
                }
            }
            //Can not prune, doesn't contain the index.
            else if (caPruneValue == false && containsIndex == false)
            {
                State.UndoRedo.Do(new Undoable(State, () =>
                {
                    IValueParent parent = ValueContainer.CreateValueParent(Indexer);
                    TObjectElementValue element = CreateElement(parent, value);
                    ValueContainer[Indexer] = element;
                    NotifyValueChanged();
                }, () =>
                {
                    ValueContainer.Delete(Indexer);
                    NotifyValueChanged();
                }, "undoredo.set.property.id.to", Indexer, value));
            }
            else if (caPruneValue == false && containsIndex) //Can not prune, contains the index.
            {
                // A stored element of another type is replaced by a new one, and undo puts the old
                // instance back instead of copying its content.
                if (elementIsTheSameType == false)
                {
                    IValue previous = ValueContainer[Indexer];
                    State.UndoRedo.Do(new Undoable(State, () =>
                    {
                        IValueParent parent = ValueContainer.CreateValueParent(Indexer);
                        TObjectElementValue element = CreateElement(parent, value);
                        ValueContainer[Indexer] = element;
                        NotifyValueChanged();
                    }, () =>
                    {
                        ValueContainer[Indexer] = previous;
                        NotifyValueChanged();
                    }, "undoredo.set.property.id.to", Indexer, value));
                }
                else
                {
                    ElementState previous = ValueContainer.GetChildContent(Indexer);
                    ElementState newState = ValueToElementState(value);

                    // Writing the same content is skipped, so repeated sets with an unchanged
                    // value add no undo steps.
                    if (newState.Equals(previous) == false)
                    {
                        State.UndoRedo.Do(new Undoable(State, () =>
                        {
                            ValueContainer.SetChildContent(Indexer, newState);
                            NotifyValueChanged();
                        }, () =>
                        {
                            ValueContainer.SetChildContent(Indexer, previous);
                            NotifyValueChanged();
                        }, "undoredo.set.property.id.to", Indexer, value));
                    }
                }
            }
            else if (caPruneValue && containsIndex) //Can prune and contains the index.
            {

                IValue previous = ValueContainer[Indexer];
                State.UndoRedo.Do(new Undoable(State, () =>
                {
                    ValueContainer.Delete(Indexer);
                    NotifyValueChanged();
                }, () =>
                {
                    ValueContainer[Indexer] = previous;
                    NotifyValueChanged();
                }, "undoredo.set.property.id.to", Indexer, value));
            }

            #region Notify Reference Changed

            // Runs after the change is applied, so overrides can read the new value through Value
            // and compare it with previousValue.
            if (this is IReferenceProperty) NotifyReferenceChanged(previousValue);

            #endregion
        }

        /// <summary>
        /// Method that is called after the element has been set.
        /// </summary>
        /// <param name="previousValue"></param>
        protected virtual void NotifyReferenceChanged(T previousValue)
        {

        }
    }

    #endregion
}
