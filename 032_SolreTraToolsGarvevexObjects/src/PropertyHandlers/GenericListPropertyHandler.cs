/*
 * Edits a list-valued property as a set of child property handlers, one per element, kept in step
 * with a list container stored in the parent value container at Indexer. Reads and writes reach
 * the private list operations here through a CallbackList exposed as the property value and
 * through the nested GenericItems class. Each editing operation opens an undo/redo transaction,
 * calls EnsureRootElementIsPresent, and records an Undoable. Its forward step puts the retained
 * list container back if it is absent, and its backward step removes it again in that case. Child
 * handlers carry their position in Indexer, so inserting or removing in the middle shifts the
 * Indexer of the handlers after that point. Subclasses supply the concrete list container through
 * CreateListType.
 */
#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Helpers;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;
using IClassValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

#endregion

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// Base for array and list handlers. Keeps PropertyHandlers and OriginalElement aligned, so
    /// handler i always edits element i of the container.
    /// </summary>
    public abstract class GenericListPropertyHandler :
        PropertyHandlerWithClassData<IListProperty>
    {
        #region FIELDS/CONSTANTS

        /// <summary>
        /// Live list view returned by GetValue. Every member is a callback into this handler, so
        /// reading or changing it reads or edits the child handlers and the container.
        /// </summary>
        private CallbackList<object> Value { get; }

        /// <summary>
        /// Given this list's Indexer, yields the class-level default for the whole list. Element
        /// defaults are picked out of it by position.
        /// </summary>
        private Func<int, IClassValue> DefaultElementFunc { get; }

        #endregion

        #region PROPERTIES

        public GenericItems Items { get; }
        /// <summary>
        /// Null when the default value is not a list value. DefaultSize then falls back to
        /// ExpectedSize.
        /// </summary>
        public IListValue DefaultValue => DefaultElementFunc(Indexer).As<IListValue>();
        /// <summary>
        /// One child handler per list element, in element order.
        /// </summary>
        private List<PropertyHandler> PropertyHandlers { get; }
        public virtual int? ExpectedSize { get; }
        /// <summary>
        /// Example: a default list of 3 values gives 3. With no default list and ExpectedSize 4, it
        /// gives 4. With neither, it gives 0.
        /// </summary>
        public int DefaultSize => DefaultValue?.Values.Count ?? ExpectedSize ?? 0;
        /// <summary>
        /// The list container found or created by the constructor. It is kept even while it is
        /// detached from ValueContainer, so that edits can attach it again.
        /// </summary>
        private IValueContainer OriginalElement { get; }

        /// <summary>
        /// A list missing from the container counts as default. A list whose default is empty is
        /// default only when it is empty too. Otherwise the counts must match and every child must
        /// be default. Example: a default of 3 with 3 default children gives true, while 4 children
        /// give false.
        /// </summary>
        public override bool IsDefault
        {
            get
            {
                if (!ValueContainer.Contains(Indexer))
                    return true;

                var thisCount = Value.Count;
                var defaultCount = DefaultSize;

                if (defaultCount == 0)
                    return thisCount == 0;

                if (defaultCount != thisCount)
                    return false;

                return PropertyHandlers.All(pc => pc.IsDefault);
            }
        }
        #endregion

        #region CONSTRUCTOR

        /// <summary>
        /// Sets Indexer, Property, ValueContainer and State before anything else, because the
        /// container lookup and the child creation below read them.
        /// </summary>
        public GenericListPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
            IValueContainer objectValue, Func<int, IClassValue> defaultElementFunc, State state) : base(parentHandler)
        {
            Indexer = indexer;
            PropertyHandlers = new List<PropertyHandler>();

            Property = (IListProperty)property;
            ValueContainer = objectValue;
            State = state;
            DefaultElementFunc = defaultElementFunc.ThrowOnNullArgument(nameof(defaultElementFunc));

            var existing = false;
            // When no list exists yet, a new one from CreateListType is linked to a fresh value
            // parent and stored at Indexer.
            if (!ValueContainer.Contains(Indexer))
            {
                var valueParent = ValueContainer.CreateValueParent(Indexer);
                var newContainer = CreateListType(valueParent);
                valueParent.Value = newContainer;
                ValueContainer[Indexer] = newContainer;
            }
            else
            {
                existing = true;
            }

            var container = (IValueContainer)ValueContainer[Indexer];
            OriginalElement = container;

            // An existing list gets one handler per stored element. A newly created list gets
            // DefaultSize handlers.
            var count = existing
                ? container.Count
                : DefaultSize;

            for (var i = 0; i < count; i++)
            {
                var handler = CreatePropertyHandlerAtIndex(i, container);
                PropertyHandlers.Add(handler);
            }

            // The constant false returned by the callback list is passed where the other members
            // map one to one onto the private methods below.
            Value = new CallbackList<object>(Setter, Getter, Count, () => false, Add, Clear, Contains, CopyTo, GetEnumerator, IndexOf, Insert, Remove, RemoveAt);

            Items = new GenericItems(this);
        }
        #endregion

        #region METHODS

        /// <summary>
        /// Builds a child handler for the element type at the given position, with this handler as
        /// parent. Its default function returns element i of this list's default value, or null
        /// when the default is missing or too short. Example: with a default of 2 values, i = 2
        /// gets null.
        /// </summary>
        private PropertyHandler CreatePropertyHandlerAtIndex(int index, IValueContainer parentElement)
        {
            return State.HandlerFactory.Create(new PropertyHandlerPattern {PropertyType = Property.Type}, this, index,
                Property.UniqueProperty?.Property, i =>
                {
                    var listValue = DefaultElementFunc(Indexer).As<IListValue>();
                    return listValue != null && i < listValue.Values.Count ? listValue.Values[i] : null;
                }, parentElement, State);
        }

        /// <summary>
        /// Removes the handler at index and lowers the Indexer of each later handler by one, so
        /// positions stay contiguous, then unregisters the removed handler. Example: with handlers
        /// 0 to 3, removing 1 makes the former 2 and 3 become 1 and 2.
        /// </summary>
        private void RemovePropertyHandlerAtIndex(int index)
        {
            var removedHandler = PropertyHandlers[index];
            PropertyHandlers.RemoveAt(index);
            for (var i = index; i < PropertyHandlers.Count; i++)
                PropertyHandlers[i].Indexer--;
            removedHandler.Unregister();
        }

        /// <summary>
        /// Resets the list to its default length and contents as one undoable step. The elements
        /// present before the call are snapshotted by indexer first, so the backward step can write
        /// them back.
        /// </summary>
        public override void ClearToDefault()
        {
            var valuesSaved = new Dictionary<int, IValue>();
            var listContainer = OriginalElement;
            var savedIndexers = new List<int>(listContainer.GetIndexers());
            foreach (var oldIndexer in savedIndexers)
                valuesSaved.Add(oldIndexer, listContainer[oldIndexer]);

            // These optionals are filled on the first forward run and reused on redo. Redo then
            // sees the same existence flag and default count as the original run.
            Optional<bool> elementExists = Optional.NotDefined;
            Optional<int> defaultListCount = Optional.NotDefined;

            using (State.UndoRedo.StartTransaction("undoredo.clear.to.default"))
            {
                EnsureRootElementIsPresent();

                State.UndoRedo.Do(new Undoable(State, () =>
                {
                    if (!elementExists.IsDefined)
                        elementExists = Optional<bool>.Defined(ValueContainer.Contains(Indexer));

                    if (!elementExists.Value)
                        ValueContainer[Indexer] = (IValue)OriginalElement;

                    if (!defaultListCount.IsDefined)
                        defaultListCount = Optional<int>.Defined(DefaultSize);

                    // Walks the snapshot from the end, so deleting a position never shifts one
                    // still to be visited. Positions at or past the default count are deleted, and
                    // the rest are reset by their own handler. Example: 5 saved elements and a
                    // default of 3 delete 4 and 3, then reset 2, 1 and 0.
                    for (var i = savedIndexers.Count - 1; i >= 0; i--)
                    {
                        var indexer = savedIndexers[i];
                        if (indexer >= defaultListCount.Value)
                        {
                            listContainer.Delete(indexer);
                            RemovePropertyHandlerAtIndex(indexer);
                        }
                        else
                        {
                            PropertyHandlers[indexer].ClearToDefault();
                        }
                    }

                    // Appends handlers when the list was shorter than the default. Example: 1
                    // saved element and a default of 3 create handlers 1 and 2.
                    for (var i = savedIndexers.Count; i < defaultListCount.Value; i++)
                    {
                        var handler = CreatePropertyHandlerAtIndex(i, listContainer);
                        PropertyHandlers.Add(handler);
                    }
                    NotifyValueChanged();
                }, () =>
                {
                    // The highest position present before the reset is taken from the last
                    // snapshot entry, or -1 if the list was empty.
                    var maxIndex = savedIndexers.Any() ? savedIndexers.Last() : -1;
                    // Positions above maxIndex were added by the forward step and are deleted, and
                    // the others get their saved values back. Example: 1 saved element and a
                    // default of 3 delete 2 and 1, then restore 0.
                    for (var i = defaultListCount.Value - 1; i >= 0; i--)
                    {
                        if (i > maxIndex)
                        {
                            listContainer.Delete(i);
                            RemovePropertyHandlerAtIndex(i);
                        }
                        else
                        {
                            listContainer[i] = valuesSaved[i];
                        }
                    }

                    // Recreates the elements beyond the default count that the forward step
                    // deleted. The saved value is written back into its slot before the handler
                    // is created.
                    for (var i = defaultListCount.Value; i <= maxIndex; i++)
                    {
                        listContainer[i] = valuesSaved[i];
                        var handler = CreatePropertyHandlerAtIndex(i, listContainer);
                        PropertyHandlers.Add(handler);
                    }

                    if (!elementExists.Value)
                        ValueContainer.Delete(Indexer);
                    NotifyValueChanged();
                }, "undoredo.clear.to.default"));
            }
        }

        /// <summary>
        /// Creates the concrete empty list container under the given value parent. The parent may
        /// be null when called from GetElement or GetDefaultElement.
        /// </summary>
        public abstract IValue CreateListType(IValueParent valueParent);

        /// <summary>
        /// Returns the live callback list rather than a copy, so callers see later edits.
        /// </summary>
        protected override object GetValue()
        {
            return Value;
        }

        /// <summary>
        /// Whole-list assignment is not supported. Contents change only through the list operations
        /// or Items.
        /// </summary>
        protected override void SetValue(object value)
        {
            throw new InvalidOperationException(
                "Cannot set the value of an array or list.  Call .AsArray() or .AsList() and operate on the ArrayPropertyHandler or ListPropertyHandler directly.");
        }

        public PropertyHandler this[int index] => PropertyHandlers[index];

        private void Setter(int index, object value)
        {
            PropertyHandlers[index].Value = value;
        }

        private object Getter(int index)
        {
            return PropertyHandlers[index].Value;
        }

        public int Count()
        {
            return PropertyHandlers.Count;
        }

        /// <summary>
        /// Wraps the append done by AddHandler and the value assignment in one outer transaction
        /// carrying the value.
        /// </summary>
        private void Add(object value)
        {
            using (State.UndoRedo.StartTransaction("undoredo.add.value.to.list", value))
            {
                var result = AddHandler();
                PropertyHandlers[result].Value = value;
            }
        }

        /// <summary>
        /// Appends one element with a default-created handler and returns its position. The
        /// position is read from the container count before the transaction.
        /// </summary>
        private int AddHandler()
        {
            var index = OriginalElement.Count;

            // On the first forward run, the element produced by creating the handler is captured.
            // On redo, that captured element is written back before the handler is created, so the
            // handler binds to the same element.
            Optional<bool> elementExists = Optional.NotDefined;
            Optional<IValue> value = Optional.NotDefined;

            using (State.UndoRedo.StartTransaction("undoredo.list.add"))
            {
                EnsureRootElementIsPresent();

                State.UndoRedo.Do(new Undoable(State, () =>
                {
                    if (!elementExists.IsDefined)
                        elementExists = Optional<bool>.Defined(ValueContainer.Contains(Indexer));

                    if (!elementExists.Value)
                        ValueContainer[Indexer] = (IValue)OriginalElement;

                    PropertyHandler propertyHandler;
                    if (!value.IsDefined)
                    {
                        propertyHandler = CreatePropertyHandlerAtIndex(index, OriginalElement);
                        value = Optional<IValue>.Defined(OriginalElement[index]);
                    }
                    else
                    {
                        OriginalElement[index] = value.Value;
                        propertyHandler = CreatePropertyHandlerAtIndex(index, OriginalElement);
                    }

                    PropertyHandlers.Add(propertyHandler);
                }, () =>
                {
                    OriginalElement.Delete(index);
                    RemovePropertyHandlerAtIndex(index);

                    if (!elementExists.Value)
                        ValueContainer.Delete(Indexer);
                }, "undoredo.list.add"));
            }
            return index;
        }

        /// <summary>
        /// Inserts a default element at index. The element slot is opened with null first and the
        /// handlers from index onward have their Indexer raised. Example: in a list of 3, inserting
        /// at 1 moves handlers 1 and 2 to 2 and 3.
        /// </summary>
        private void InsertHandler(int index)
        {
            Optional<bool> elementExists = Optional.NotDefined;
            Optional<IValue> value = Optional.NotDefined;

            // Like the other editing operations, this step runs in its own transaction after
            // EnsureRootElementIsPresent.
            using (State.UndoRedo.StartTransaction("undoredo.insert.at.index", index))
            {
            EnsureRootElementIsPresent();
            State.UndoRedo.Do(new Undoable(State, () =>
            {
                if (!elementExists.IsDefined)
                    elementExists = Optional<bool>.Defined(ValueContainer.Contains(Indexer));

                if (!elementExists.Value)
                    ValueContainer[Indexer] = (IValue)OriginalElement;

                OriginalElement.Insert(index, null);
                for (var i = index; i < PropertyHandlers.Count; i++)
                    PropertyHandlers[i].Indexer++;

                PropertyHandler handler;
                if (!value.IsDefined)
                {
                    handler = CreatePropertyHandlerAtIndex(index, OriginalElement);
                    // Same capture and replay of the created element as in AddHandler, so redo
                    // restores the element from the first run.
                    value = Optional<IValue>.Defined(OriginalElement[index]);
                }
                else
                {
                    OriginalElement[index] = value.Value;
                    handler = CreatePropertyHandlerAtIndex(index, OriginalElement);
                }

                PropertyHandlers.Insert(index, handler);

                NotifyValueChanged();
            }, () =>
            {
                OriginalElement.Delete(index);
                RemovePropertyHandlerAtIndex(index);

                if (!elementExists.Value)
                    ValueContainer.Delete(Indexer);

                NotifyValueChanged();
            }, "undoredo.insert.at.index", index));
            }
        }

        /// <summary>
        /// Removes every element as one undoable step, after snapshotting the stored elements by
        /// indexer.
        /// </summary>
        private void Clear()
        {
            var valuesSaved = new Dictionary<int, IValue>();
            var listContainer = OriginalElement;
            var savedIndexers = new List<int>(listContainer.GetIndexers());
            foreach (var oldIndexer in savedIndexers)
                valuesSaved.Add(oldIndexer, listContainer[oldIndexer]);

            Optional<bool> elementExists = Optional.NotDefined;

            using (State.UndoRedo.StartTransaction("undoredo.clear.list"))
            {
                EnsureRootElementIsPresent();
                State.UndoRedo.Do(new Undoable(State, () =>
                {
                    if (!elementExists.IsDefined)
                        elementExists = ValueContainer.Contains(Indexer);

                    if (!elementExists.Value)
                        ValueContainer[Indexer] = (IValue)OriginalElement;

                    // Deletes from the last position down, so each RemovePropertyHandlerAtIndex
                    // call has no later handlers to shift.
                    for (var i = savedIndexers.Count - 1; i >= 0; i--)
                    {
                        var indexer = savedIndexers[i];
                        OriginalElement.Delete(indexer);
                        RemovePropertyHandlerAtIndex(indexer);
                    }
                    NotifyValueChanged();
                }, () =>
                {
                    // Restores in ascending snapshot order. Each appended handler then lands at
                    // the same position as its restored element.
                    for (var i = 0; i < savedIndexers.Count; i++)
                    {
                        var indexer = savedIndexers[i];
                        OriginalElement[indexer] = valuesSaved[indexer];
                        var handler = CreatePropertyHandlerAtIndex(indexer, OriginalElement);
                        PropertyHandlers.Add(handler);
                    }

                    if (!elementExists.Value)
                        ValueContainer.Delete(Indexer);
                    NotifyValueChanged();
                }, "undoredo.clear.list"));
            }
        }

        /// <summary>
        /// Compares with object.Equals, so value types and types that override Equals match by
        /// value. The scan stops at the first match.
        /// </summary>
        private bool Contains(object value)
        {
            foreach (var propertyHandler in PropertyHandlers)
                if (Equals(propertyHandler.Value, value)) return true;
            return false;
        }

        /// <summary>
        /// Copies the current child values in order, starting at startIndex in dest.
        /// </summary>
        private void CopyTo(object[] dest, int startIndex)
        {
            var i = startIndex;
            foreach (var propertyHandler in PropertyHandlers)
                dest[i++] = propertyHandler.Value;
        }

        /// <summary>
        /// Enumerates lazily, reading each child's Value only when the enumerator reaches it.
        /// </summary>
        private IEnumerator<object> GetEnumerator()
        {
            foreach (var propertyHandler in PropertyHandlers)
                yield return propertyHandler.Value;
        }

        /// <summary>
        /// Returns the position of the first child whose value equals value, or -1.
        /// </summary>
        private int IndexOf(object value)
        {
            for (var i = 0; i < PropertyHandlers.Count; i++)
                if (Equals(PropertyHandlers[i].Value, value))
                    return i;
            return -1;
        }

        /// <summary>
        /// Opens a null slot at index, shifts the later handlers up, and creates and inserts a
        /// handler there. Because the value is assigned inside the forward step, redo assigns it
        /// again.
        /// </summary>
        private void Insert(int index, object value)
        {
            Optional<bool> elementExists = Optional.NotDefined;

            using (State.UndoRedo.StartTransaction("undoredo.insert.value.at.index", value, index))
            {
                EnsureRootElementIsPresent();
                State.UndoRedo.Do(new Undoable(State, () =>
                {
                    if (!elementExists.IsDefined)
                        elementExists = ValueContainer.Contains(Indexer);

                    if (!elementExists.Value)
                        ValueContainer[Indexer] = (IValue)OriginalElement;

                    OriginalElement.Insert(index, null);
                    for (var i = index; i < PropertyHandlers.Count; i++)
                        PropertyHandlers[i].Indexer++;

                    var handler = CreatePropertyHandlerAtIndex(index, OriginalElement);
                    PropertyHandlers.Insert(index, handler);
                    handler.Value = value;
                    NotifyValueChanged();
                }, () =>
                {
                    OriginalElement.Delete(index);
                    RemovePropertyHandlerAtIndex(index);

                    if (!elementExists.Value)
                        ValueContainer.Delete(Indexer);
                    NotifyValueChanged();
                }, "undoredo.insert.value.at.index", value, index));
            }
        }

        /// <summary>
        /// Removes only the first matching element. When nothing matches it returns false without
        /// opening a transaction.
        /// </summary>
        private bool Remove(object value)
        {
            var index = IndexOf(value);
            if (index >= 0)
            {
                RemoveAt(index);
                return true;
            }

            return false;
        }

        /// <summary>
        /// The element is read before the transaction so that undo can reinsert it. An out-of-range
        /// index therefore fails before any undo record is made.
        /// </summary>
        private void RemoveAt(int index)
        {
            var savedValue = OriginalElement[index];
            Optional<bool> elementExists = Optional.NotDefined;

            using (State.UndoRedo.StartTransaction("undoredo.remove.at.index", index))
            {
                EnsureRootElementIsPresent();

                State.UndoRedo.Do(new Undoable(State, () =>
                {
                    if (!elementExists.IsDefined)
                        elementExists = ValueContainer.Contains(Indexer);

                    if (!elementExists.Value)
                        ValueContainer[Indexer] = (IValue)OriginalElement;

                    // The handler is removed first, which also shifts the later handlers down, and
                    // then the element is deleted from the container.
                    RemovePropertyHandlerAtIndex(index);
                    OriginalElement.Delete(index);
                    NotifyValueChanged();
                }, () =>
                {
                    // Reinserts the saved element and raises the later handlers' Indexer, then
                    // creates a new handler for the restored element.
                    OriginalElement.Insert(index, savedValue);
                    for (var i = index; i < PropertyHandlers.Count; i++)
                        PropertyHandlers[i].Indexer++;

                    var handler = CreatePropertyHandlerAtIndex(index, OriginalElement);
                    PropertyHandlers.Insert(index, handler);
                    if (!elementExists.Value)
                        ValueContainer.Delete(Indexer);
                    NotifyValueChanged();
                }, "undoredo.remove.at.index", index));
            }
        }

        /// <summary>
        /// Replaces the contents with the elements of value inside one transaction. The list is
        /// cleared, then each source element is appended with a default handler and handed to that
        /// child's SetElement. Value is used as an IValueContainer.
        /// </summary>
        public override void SetElement(IValue value)
        {
            using (State.UndoRedo.StartTransaction("undoredo.list.set.element"))
            {
                var container = value as IValueContainer;
                Clear();
                for (var i = 0; i < container.Count; i++)
                {
                    var el = container[i];
                    Items.Add();
                    Items[i].SetElement(el);
                }
            }
        }

        /// <summary>
        /// Builds a detached copy of the current list. Each child writes its element into a value
        /// parent at its own position. When this list is absent, the default element is returned
        /// instead.
        /// </summary>
        public override ObjectElement GetElement(IValueParent optionalParentElement = null)
        {
            ObjectElement newObjectValue;
            if (ValueContainer.Contains(Indexer))
            {
                var container = (IValueContainer)CreateListType(optionalParentElement);
                newObjectValue = (ObjectElement)container;
                for (var i = 0; i < PropertyHandlers.Count; i++)
                {
                    var valueParent = container.CreateValueParent(i);
                    PropertyHandlers[i].GetElement(valueParent);
                }
            }
            else
            {
                newObjectValue = GetDefaultElement(optionalParentElement);
            }

            // When a parent is supplied, the result is also linked into it.
            if (optionalParentElement != null)
                optionalParentElement.Value = (IValue)newObjectValue;

            return newObjectValue;
        }

        /// <summary>
        /// Builds a new list of DefaultSize default elements without touching the live container or
        /// PropertyHandlers.
        /// </summary>
        public override ObjectElement GetDefaultElement(IValueParent optionalParentElement = null)
        {
            var container = (IValueContainer)CreateListType(optionalParentElement);
            for (var i = 0; i < DefaultSize; i++)
            {
                var handler = CreatePropertyHandlerAtIndex(i, container);
                // Each temporary handler is unregistered at once and is used only to produce its
                // default element for position i.
                handler.Unregister();
                var valueParent = container.CreateValueParent(i);
                var newObjectValue = handler.GetDefaultElement(valueParent);
                valueParent.Value = (IValue)newObjectValue;
            }

            return (ObjectElement)container;
        }

        #endregion

        #region GenericItems CLASS

        /// <summary>
        /// Public facade over the handler's private list operations. It adds Insert(index) and
        /// Add() for default elements, plus iteration helpers.
        /// </summary>
        public class GenericItems : IEnumerable<PropertyHandler>
        {
            #region FIELDS/CONSTANTS

            private readonly GenericListPropertyHandler handler;

            #endregion

            #region CONSTRUCTOR

            public GenericItems(GenericListPropertyHandler handler)
            {
                this.handler = handler;
            }

            #endregion

            public PropertyHandler this[int index] => handler[index];

            public void Add()
            {
                handler.AddHandler();
            }

            public void Add(object value)
            {
                handler.Add(value);
            }

            /// <summary>
            /// The generic overloads pass the value on as object, so the behavior matches the
            /// object overloads.
            /// </summary>
            public void Add<T>(T value)
            {
                handler.Add(value);
            }

            public void Clear()
            {
                handler.Clear();
            }

            public bool Contains(object value)
            {
                return handler.Contains(value);
            }

            public bool Contains<T>(T value)
            {
                return handler.Contains(value);
            }

            /// <summary>
            /// Reads the current number of child handlers on each access.
            /// </summary>
            public int Count => handler.Count();

            public int IndexOf(object value)
            {
                return handler.IndexOf(value);
            }

            public int IndexOf<T>(T value)
            {
                return handler.IndexOf(value);
            }

            public void Insert(int index, object value)
            {
                handler.Insert(index, value);
            }

            public void Insert<T>(int index, T value)
            {
                handler.Insert(index, value);
            }

            public void Insert(int index)
            {
                handler.InsertHandler(index);
            }

            public void RemoveAt(int index)
            {
                handler.RemoveAt(index);
            }

            public bool Remove(object value)
            {
                return handler.Remove(value);
            }

            public bool Remove<T>(T value)
            {
                return handler.Remove(value);
            }

            /// <summary>
            /// Count and the indexer are read again on each pass, so the loop follows the list as
            /// it is at that moment.
            /// </summary>
            public void ForEachValue(Action<object> action)
            {
                for (var i = 0; i < Count; i++)
                    action(this[i].Value);
            }

            public void ForEachValue<T>(Action<T> action)
            {
                for (var i = 0; i < Count; i++)
                    action((T)this[i].Value);
            }

            public void ForEach(Action<PropertyHandler> action)
            {
                for (var i = 0; i < Count; i++)
                    action(this[i]);
            }

            /// <summary>
            /// Stops at the first handler for which func returns false.
            /// </summary>
            public void ForEach(Func<PropertyHandler, bool> func)
            {
                for (var i = 0; i < Count; i++)
                    if (!func(this[i])) return;
            }

            public void ForEach(Func<int, PropertyHandler, bool> func)
            {
                for (var i = 0; i < Count; i++)
                    if (!func(i, this[i])) return;
            }

            public void ForEach(Action<int, PropertyHandler> action)
            {
                for (var i = 0; i < Count; i++)
                    action(i, this[i]);
            }

            /// <summary>
            /// Yields the child handlers lazily, reading Count and the indexer on each step.
            /// </summary>
            public IEnumerator<PropertyHandler> GetEnumerator()
            {
                for (var i = 0; i < Count; i++)
                    yield return this[i];
            }

            IEnumerator IEnumerable.GetEnumerator()
            {
                for (var i = 0; i < Count; i++)
                    yield return this[i];
            }
        }
        #endregion
    }
}
