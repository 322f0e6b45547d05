using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Helpers;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A generic struct property handler.
    /// </summary>
    public abstract class GenericStructPropertyHandler : PropertyHandlerWithClassData<StructProperty>
    {
        //#####################################################################
        #region Types

        /// <summary>
        /// Provides access to the strut property handler's sub-elements.
        /// </summary>
        public class GenericItems : IEnumerable<PropertyHandler>
        {
            /// <summary>
            /// The underlying data.
            /// </summary>
            private GenericStructPropertyHandler handler;

            /// <summary>
            /// The lazily constructed element to handler mapping.
            /// </summary>
            private OneToManyOrderedDictionary<StructElementSet, PropertyHandler> elementsToHandlersMapping;

            /// <summary>
            /// Constructor.
            /// </summary>
            /// <param name="handler">The underlying data.</param>
            public GenericItems(GenericStructPropertyHandler handler)
            {
                this.handler = handler;
            }

            /// <summary>
            /// Gets the all instances of a struct element in the struct.
            /// </summary>
            /// <param name="element">The struct element to look for.</param>
            /// <returns>All instances of the struct element. This could include repeated elements.</returns>
            public IEnumerable<PropertyHandler> this[StructElementSet element]
            {
                get
                {
                    // The element-to-handler map is built on the first lookup and then kept, so a
                    // handler list that changes after that point is not reflected here.
                    if (this.elementsToHandlersMapping == null)
                    {
                        this.elementsToHandlersMapping = new OneToManyOrderedDictionary<StructElementSet, PropertyHandler>();
                        // Walks by position, so handler i is paired with the property's element i;
                        // both lists come from the same element list in the constructor and stay
                        // the same length.
                        for (int i = 0; i < this.Count; i++)
                        {
                            // With no property metadata the map stays empty, and every lookup
                            // yields nothing.
                            if (this.handler.Property != null)
                            {
                                var id = this.handler.Property.Elements[i].Id;

                                // Elements with no id cannot be looked up by element and are left
                                // out of the map, though they are still reachable by index.
                                if (id.HasValue)
                                {
                                    // One id can map to several handlers when an element repeats,
                                    // and they keep their positional order.
                                    this.elementsToHandlersMapping.Add(id.Value, this[i]);
                                }
                            }
                        }
                    }

                    // An element that is not in the map yields an empty sequence rather than
                    // throwing.
                    if (this.elementsToHandlersMapping.TryGetValues(element, out var list))
                    {
                        foreach (var listElement in list)
                        {
                            yield return listElement;
                        }
                    }
                }
            }

            /// <summary>
            /// Gets a struct element by index.
            /// </summary>
            /// <param name="index">The index of the value to retrieve.</param>
            /// <returns>The value.</returns>
            public PropertyHandler this[int index]
            {
                get
                {
                    return handler[index];
                }
            }

            /// <summary>
            /// Gets the count of struct elements in the property.
            /// </summary>
            public int Count
            {
                get
                {
                    return this.handler.Count();
                }
            }

            /// <summary>
            /// Calls the given action for each element in this struct.
            /// </summary>
            /// <param name="action">The action to apply to each element of this collection.</param>
            public void ForEach(Action<PropertyHandler> action)
            {
                // Count is read again on every pass, so it always matches the current handler
                // list.
                for (int I=0; I < this.Count; I++)
                {
                    action(this[I]);
                }    
            }

            /// <summary>
            /// Calls the given action for each element in this struct until the
            /// action returns false.
            /// </summary>
            /// <param name="func">The function to call for each element.</param>
            public void ForEach(Func<PropertyHandler, bool> func)
            {
                for (int I = 0; I < this.Count; I++)
                {
                    // Stops at the first false result; any remaining elements are not visited.
                    if (!func(this[I]))
                    {
                        return;
                    }
                }
            }

            /// <summary>
            /// Calls the given action for each element in this struct until the
            /// action returns false.
            /// </summary>
            /// <param name="func">The function to call for each element.</param>
            public void ForEach(Func<int, PropertyHandler, bool> func)
            {
                for (int I = 0; I < this.Count; I++)
                {
                    if (!func(I, this[I]))
                    {
                        return;
                    }
                }
            }

            /// <summary>
            /// Calls the given action for each element in this struct.
            /// </summary>
            /// <param name="action">The action to call for each element.</param>
            public void ForEach(Action<int, PropertyHandler> action)
            {
                for (int I = 0; I < this.Count; I++)
                {
                    action(I, this[I]);
                }
            }

            /// <summary>
            /// Gets an enumerator that can be used to walk through
            /// all of the struct elements in place.
            /// </summary>
            /// <returns>The enumerator.</returns>
            public IEnumerator<PropertyHandler> GetEnumerator()
            {
                for (int I = 0; I < this.Count; I++)
                {
                    yield return this[I];
                }
            }

            /// <summary>
            /// Gets an enumerator that can be used to walk through
            /// all of the struct elements in place.
            /// </summary>
            /// <returns>The enumerator.</returns>
            IEnumerator IEnumerable.GetEnumerator()
            {
                for (int I = 0; I < this.Count; I++)
                {
                    yield return this[I];
                }
            }
        }
        #endregion

        //#####################################################################
        #region Properties

        /// <summary>
        /// Gets the items in the struct.
        /// </summary>
        public GenericItems Items { get; }

        /// <summary>
        /// Gets a list wrapper around the property handlers that are the
        /// values.
        /// </summary>
        public CallbackList<object> Value { get; }

        /// <summary>
        /// Gets the function that returns the default element at a given property
        /// location.
        /// </summary>
        private Func<int, Classes.Elements.IValue> DefaultElementFunc { get; }

        /// <summary>
        /// Gets the default value.
        /// </summary>
        public Classes.Elements.Struct DefaultValue
        {
            get
            {
                // Yields null when the default at this indexer is missing or is not a struct.
                return this.DefaultElementFunc(this.Indexer).As<Classes.Elements.Struct>();
            }
        }

        /// <summary>
        /// Gets the list of handlers.
        /// </summary>
        private List<PropertyHandler> PropertyHandlers { get; }

        /// <summary>
        /// Gets the element in the original device from which this
        /// handler was created.
        /// </summary>
        private Elements.Struct OriginalElement { get; }

        /// <summary>
        /// Returns true if the property is in a default state.
        /// </summary>
        public override bool IsDefault
        {
            get
            {
                // A struct with no stored value counts as default, whatever its sub-handlers
                // report.
                if (!ValueContainer.Contains(this.Indexer))
                {
                    return true;
                }

                // Otherwise the struct is default only if every sub-handler is, so an empty
                // handler list counts as default.
                foreach (var handler in this.PropertyHandlers)
                {
                    if (!handler.IsDefault)
                    {
                        return false;
                    }
                }

                return true;
            }
        }
        #endregion

        //#####################################################################
        #region Construction

        /// <summary>
        /// Constructor for a generic struct property handler.
        /// </summary>
        /// <param name="parentHandler">The parent property handler.  Can be null.</param>
        /// <param name="property">The metadata regarding the property.</param>
        /// <param name="indexer">The index of this property.  If greater than 0, then
        /// the property is a repeating property.</param>
        /// <param name="objectValue">The value on the object in which this property is a part.</param>
        /// <param name="defaultElementFunc">Gets the default element
        /// at a given property location.</param>
        /// <param name="state">The state of the application.</param>
        public GenericStructPropertyHandler(
            PropertyHandler parentHandler,
            IProperty property,
            int indexer,
            IValueContainer objectValue,
            Func<int, Classes.Elements.IValue> defaultElementFunc,
            State state) : base(parentHandler)
        {
            StructProperty prop = (StructProperty)property;
            this.Property = prop;
            this.Indexer = indexer;
            this.ValueContainer = objectValue;
            this.State = state;
            this.DefaultElementFunc = defaultElementFunc.ThrowOnNullArgument<Func<int, Classes.Elements.IValue>>(nameof(defaultElementFunc));
            this.PropertyHandlers = new List<PropertyHandler>();

            var index = 0;

            // Creates and stores an empty struct when none exists, so the cast below and the
            // sub-handlers always have an element to bind to.
            if (!ValueContainer.Contains(this.Indexer))
            {
                var valueParent = objectValue.CreateValueParent(this.Indexer);
                var value = new Elements.Struct(valueParent.AsObjectElement(), this.State);
                valueParent.Value = value;
                ValueContainer[this.Indexer] = value;                
            }

            // The cast throws if the stored value at this indexer is not a struct element.
            this.OriginalElement = (Elements.Struct)objectValue[this.Indexer];
            prop.Elements.ForEach(element =>
            {
                var list = this.PropertyHandlers;
                var factory = this.State.HandlerFactory;

                // Each sub-handler gets its position through index++, so handler i lines up with
                // element i of the property and of the default struct.
                list.Add(
                    factory.Create(
                        new PropertyHandlerPattern() { PropertyType = element.Type },
                        this,
                        index++,
                        element.UniqueProperty?.Property,
                        i => this.DefaultElementFunc(this.Indexer).As<Classes.Elements.Struct>()?.Elements[i].Value,
                        this.OriginalElement,
                        this.State
                    )
                );
            });

            // Only positional reads and writes are supported; Add, Clear, Insert, Remove and
            // RemoveAt all throw, so the element count is fixed by the property metadata.
            this.Value = new CallbackList<object>(
                Setter,
                Getter,
                Count,
                () => false,
                Add,
                Clear,
                Contains,
                CopyTo,
                GetEnumerator,
                IndexOf,
                Insert,
                Remove,
                RemoveAt
            );

            this.Items = new GenericItems(this);
        }
        #endregion

        //#####################################################################
        #region Methods

        /// <summary>
        /// Clears the property to default values.
        /// </summary>
        public override void ClearToDefault()
        {
            using (this.State.UndoRedo.StartTransaction("undoredo.clear.to.default"))
            {
                // Runs inside the transaction so that restoring the root and resetting the
                // children undo together as one step.
                this.EnsureRootElementIsPresent();
                Optional<bool> elementExists = Optional.NotDefined;

                this.State.UndoRedo.Do(
                    new Undoable(
                        this.State,
                        () =>
                        {
                            // Whether the element existed is captured on the first run only, so a
                            // redo makes the same choice as the original action.
                            if (!elementExists.IsDefined)
                            {
                                elementExists = this.ValueContainer.Contains(this.Indexer);
                            }

                            if (!elementExists.Value)
                            {
                                // Puts the original element back when the container had none, so
                                // the children below have somewhere to write their defaults.
                                this.ValueContainer[this.Indexer] = this.OriginalElement;
                            }
                        },
                        () =>
                        {
                            // Undo deletes the element only when the action itself added it.
                            if (!elementExists.Value)
                            {
                                this.ValueContainer.Delete(this.Indexer);
                            }
                        },
                        "undoredo.clear.to.default"
                    )
                );

                // Each child reset records its own undo step within the same transaction.
                foreach (var handler in PropertyHandlers)
                {
                    handler.ClearToDefault();
                }
            }
        }

        /// <summary>
        /// Gets the default element for this struct.
        /// </summary>
        /// <param name="optionalParentElement">The optional parent value element.</param>
        /// <returns>The element.</returns>
        public override ObjectElement GetDefaultElement(IValueParent optionalParentElement = null)
        {
            var element = new Elements.Struct(optionalParentElement?.AsObjectElement(), this.State);

            foreach (var handler in this.PropertyHandlers)
            {
                // Builds one struct element per sub-handler, in handler order, each holding that
                // handler's default.
                var subElement = new Elements.StructElement(element, this.State);
                var value = handler.GetDefaultElement(subElement);

                subElement.Value = (Elements.IValue)value;
                element.Items.Add(subElement);
            }

            return element;
        }

        /// <summary>
        /// Gets the element for this property handler.
        /// </summary>
        /// <param name="optionalParentElement">The optional parent value element.</param>
        /// <returns>The element.</returns>
        public override ObjectElement GetElement(IValueParent optionalParentElement = null)
        {
            ObjectElement element;

            // A stored struct is rebuilt from each handler's current element, so positions follow
            // the handler order; otherwise the defaults are used.
            if (ValueContainer.Contains(this.Indexer))
            {
                IValueContainer valueContainer = new Elements.Struct(optionalParentElement?.AsObjectElement(), State);
                element = (ObjectElement)valueContainer;

                for (int I = 0; I < this.PropertyHandlers.Count; I++)
                {
                    var subParent = valueContainer.CreateValueParent(I);
                    var value = this.PropertyHandlers[I].GetElement(subParent);
                    valueContainer[I] = (Elements.IValue)value;
                }
            }
            else
            {
                element = this.GetDefaultElement(optionalParentElement);
            }

            // Attaching to the parent here means callers never need to assign the returned element
            // themselves.
            if (optionalParentElement != null)
            {
                optionalParentElement.Value = (Elements.IValue)element;
            }

            return element;
        }

        /// <summary>
        /// Gets the value of the property.
        /// </summary>
        /// <returns>The value.</returns>
        protected override object GetValue()
        {
            return this.Value;
        }

        /// <summary>
        /// Sets the value of the property.
        /// </summary>
        /// <param name="value">The value to set.</param>
        protected override void SetValue(object value)
        {
            // The struct's list of values is fixed, so it can only be changed through its members.
            throw new InvalidOperationException("Cannot set the value of a struct.  Call .AsStruct() and operate on the StructPropertyHandler directly.");
        }

        /// <summary>
        /// Gets the struct Tt the given index.
        /// </summary>
        /// <param name="index">The zero-based index.</param>
        /// <returns>The struct.</returns>
        public PropertyHandler this[int index]
        {
            get
            {
                return this.PropertyHandlers[index];
            }
        }

        /// <summary>
        /// Sets the value in the list.
        /// </summary>
        /// <param name="index">The index at which the value is to go.</param>
        /// <param name="value">The value to set.</param>
        private void Setter(int index, object value)
        {
            this.PropertyHandlers[index].Value = value;
        }

        /// <summary>
        /// Gets the list at the given index.
        /// </summary>
        /// <param name="index">The index of the list.</param>
        /// <returns>The list.</returns>
        private object Getter(int index)
        {
            return this.PropertyHandlers[index].Value;
        }

        /// <summary>
        /// Determines the number of structs in the struct property.
        /// </summary>
        /// <returns>The number of structs.</returns>
        public int Count()
        {
            return this.PropertyHandlers.Count;
        }

        /// <summary>
        /// Adds a value to the collection of values.
        /// </summary>
        /// <param name="value">The value to add.</param>
        private void Add(object value)
        {
            throw new InvalidOperationException();
        }

        /// <summary>
        /// Clears the collection.
        /// </summary>
        private void Clear()
        {
            throw new InvalidOperationException();
        }

        /// <summary>
        /// Determines if the collection contains a value.
        /// </summary>
        /// <param name="value">The value to look for.</param>
        /// <returns>True if the value is found.</returns>
        private bool Contains(object value)
        {
            foreach (var handler in this.PropertyHandlers)
            {
                // Compares by value equality and returns on the first handler that matches.
                if (Equals(handler.Value, value)) return true;
            }

            return false;
        }

        /// <summary>
        /// Copies the collection to a new collection starting at a given
        /// index.
        /// </summary>
        /// <param name="dest">The destination of the copy.</param>
        /// <param name="startIndex">The starting index into the destination.</param>
        private void CopyTo(object[] dest, int startIndex)
        {
            int I = startIndex;
            foreach (var handler in this.PropertyHandlers)
            {
                // Throws if dest has fewer than startIndex plus Count slots.
                dest[I++] = handler.Value;
            }
        }

        /// <summary>
        /// Gets an enumerator that can be used to walk through the structs.
        /// </summary>
        /// <returns>The enumerator.</returns>
        private IEnumerator<object> GetEnumerator()
        {
            foreach (var handler in this.PropertyHandlers)
            {
                yield return handler.Value;
            }
        }

        /// <summary>
        /// Returns the index of a particular value.
        /// </summary>
        /// <param name="value">The index of the value.</param>
        /// <returns>The index of the value or -1 if not found.</returns>
        private int IndexOf(object value)
        {
            for (int I = 0; I < this.PropertyHandlers.Count; I++)
            {
                // Returns the first matching position, so duplicate values always report the
                // lowest index.
                if (Equals(this.PropertyHandlers[I].Value, value)) return I;
            }

            return -1;
        }

        /// <summary>
        /// Inserts a property handler.
        /// </summary>
        /// <param name="index">The index at which the property handler
        /// should be inserted.</param>
        /// <param name="value">The value of the new property handler.</param>
        private void Insert(int index, object value)
        {
            throw new InvalidOperationException();
        }

        /// <summary>
        /// Removes a value from the list.
        /// </summary>
        /// <param name="value">The value to remove.</param>
        /// <returns>True if the value was found and removed.</returns>
        private bool Remove(object value)
        {
            throw new InvalidOperationException();
        }

        /// <summary>
        /// Removes the item at the given index from the list.
        /// </summary>
        /// <param name="index">The index to remove.</param>
        private void RemoveAt(int index)
        {
            throw new InvalidOperationException();
        }
        #endregion
    }
}
