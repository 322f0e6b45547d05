using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;
using IClassValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;
using List = SolreTra.Tools.Garvevex.Objects.Elements.List;
using ClassDataList = SolreTra.Tools.Garvevex.Classes.Elements.List;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// Property handler for a <see cref="ListProperty"/>.
    /// </summary>
    public class ListPropertyHandler : PropertyHandlerWithClassData<VoidProperty>
    {
        #region Constructors
        /// <summary>
        /// Creates a ListPropertyHandler, specifying an optional default list. If there is no list defined at the
        /// specified indexer, a new one is added to ValueContainer.
        /// </summary>
        /// <param name="parentHandler">Parent container of this list handler (e.g. a ListOfPropertyHandler) or null.</param>
        /// <param name="property">Must be null.</param>
        /// <param name="indexer">The indexer (or number of elements in case of a repeated property) to handle the list.</param>
        /// <param name="defaultElementFunc">Function that returns the default element, or null
        /// if no default. Must return a List when invoked.</param>
        /// <param name="objectValue">Container of values in which the list can be set or retrieved.</param>
        /// <param name="state">Object state.</param>
        public ListPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Func<int, IClassValue> defaultElementFunc, State state)
        :base(parentHandler)
        {
            // A list property carries no attributes of its own, so any non-null property is
            // rejected before any state is set.
            property.ThrowOnNotNull(()=> new ArgumentException("Argument property must be null.",nameof(property)));
            Indexer = indexer;
            ValueContainer = objectValue;
            State = state;
            // Uses the default function to build the list if one is missing, so it has to be set
            // before the check below.
            DefaultElementFunc = defaultElementFunc.ThrowOnNullArgument(nameof(defaultElementFunc));

            // An existing list is kept as it is; only a missing one is created, and without an
            // undo entry.
            if (!ValueContainer.Contains(Indexer))
            {
                // If the element does not exist at Indexer, then the list is new, and we need to create it even
                // if nothing get's set. We don't do undo here, because this is a construction which indeed, 
                // results in no change other than making the thing ready for setting, and the on-screen representation of null and an empty list
                // must be the same.

                var parentElement = ValueContainer.CreateValueParent(Indexer);

                

                var defaultValue = DefaultValue;

                // With no default list an empty List is created; otherwise a copy is built from
                // the default's node so the default itself is never shared with the edited object.
                var newValue = defaultValue == null ? new List(parentElement.AsObjectElement(), State) 
                                                    : state.ObjectFactory.Create<List>(parentElement.AsObjectElement(), defaultValue.ToNode(), state);
                // The list is linked to its holder and then stored in the container, so both
                // directions point at the same element.
                parentElement.Value = newValue;
                

                ValueContainer[Indexer] = newValue;
            }
        }

        /// <summary>
        /// Creates a ListPropertyHandler. If there is no list defined at the
        /// specified indexer, a new one is added to ValueContainer, with a reference to this property handler.
        /// </summary>
        /// <param name="parentHandler">Parent container of this list handler (e.g. a ListOfPropertyHandler) or null.</param>
        /// <param name="property">Must be null.</param>
        /// <param name="indexer">The indexer (or number of elements in case of a repeated property) to handle the list.</param>
        /// <param name="objectValue">Container of values in which the list can be set or retrieved.</param>
        /// <param name="state">Object state.</param>
        public ListPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) 
            :this(parentHandler, property, indexer, objectValue, _ => null, state)
        { }
        #endregion  // Constructors

        #region Properties

        /// <summary>
        /// Function that returns the default element, or null if nonexistent.
        /// </summary>
        private Func<int, IClassValue> DefaultElementFunc { get; }

        /// <summary>
        /// The default value of the list.
        /// </summary>
        public ClassDataList DefaultValue => DefaultElementFunc(Indexer).As<ClassDataList>();

        /// <summary>
        /// Typed representation of the PropertyHandlerType.
        /// </summary>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.List;

        ///<inheritdoc/>
        public override bool IsDefault
        {
            get
            {
                // A missing list counts as default, since it shows the same as an empty one.
                if (!ValueContainer.Contains(Indexer)) return true;

                var test =  ValueContainer[Indexer] as List;
                // A value at the indexer that is not a List is never treated as default.
                if (test == null) return false;

                var nullList = DefaultValue;

                // An absent or empty default is matched by any empty list, without comparing
                // nodes.
                if ((nullList == null) || (nullList.Elements.Count == 0)) return test.Count == 0;
                // Differing counts settle the answer before the more costly node comparison.
                if (nullList.Elements.Count != test.Count) return false; 

                return test.ToNode().Equals(nullList.ToNode());
            }
        }
        #endregion  // Properties

        #region Methods

        /// <summary>
        /// Gets a default list element.
        /// </summary>
        /// <param name="optionalParentElement">Parent element to add the new element to.</param>
        /// <returns>A new list element with the specified parent.</returns>
        public override ObjectElement GetDefaultElement(IValueParent optionalParentElement = null)
        {
            var defList = DefaultValue;
            // Same construction as in the constructor, but the parent may be null, giving an
            // unattached element.
            return defList == null ? new List(optionalParentElement?.AsObjectElement(), State) : State.ObjectFactory.Create<List>(optionalParentElement?.AsObjectElement(), defList.ToNode(), State);
        }

        /// <summary>
        /// Clears this list to its default representation, if any.
        /// </summary>
        public override void ClearToDefault()
        {
            // Building the new list and setting it share one transaction, so a single undo
            // restores the previous contents.
            using (State.UndoRedo.StartTransaction("undoredo.clear.to.default"))
            {
                var holder = ValueContainer.CreateValueParent(Indexer);

                var defaultValue = DefaultValue;

                var newEl = defaultValue == null
                    ? new List(holder.AsObjectElement(), State)
                    : State.ObjectFactory.Create<List>(holder.AsObjectElement(), defaultValue.ToNode(), State);

                // SetElement copies the new list's entries into the existing list instead of
                // swapping the element.
                SetElement(newEl);
            }
        }

        /// <summary>
        ///     Not supported. Cannot get the value of a property directly.
        /// </summary>
        /// <returns>Does not return.</returns>
        /// <exception cref="InvalidOperationException">Always.</exception>
        protected override object GetValue()
        {
            throw new InvalidOperationException("Cannot get the value of a list. Call .GetElement to get the ObjectElement structure, or create a custom PropertyHandler.");
        }

        /// <summary>
        ///     Not supported. Cannot set the value of a property directly.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <exception cref="InvalidOperationException">Always.</exception>
        protected override void SetValue(object value)
        {
            throw new InvalidOperationException("Cannot set the value of a list. Call .GetElement, operate on the ObjectElement structure directly, and then call SetElement.");
        }

        /// <summary>
        /// Validates the data, returning a different type of failure for each invalid setting.
        /// </summary>
        /// <returns>A list of Validator.Failure, empty if no failures.</returns>
        protected override List<Failure> ValidateDataType()
        {
            // Nothing to validate directly here -- validation will take place in child elements, so nothing is required to happen here
            return new List<Failure>(0);
        }

        /// <summary>
        /// Replaces the contents of the list representing this property's value, as an undoable operation.
        /// </summary>
        /// <param name="value">The list whose elements are to be stored here.</param>
        public override void SetElement(IValue value)
        {
            // The value is treated as a container of indexed entries; its entries are copied, not
            // the container itself.
            var newList = value as IValueContainer;
            Dictionary<int, IValue> valuesSaved = new Dictionary<int, IValue>();
            List<int> savedIndexers = new List<int>();
            // The current list and whether it existed are captured on the first run only, so redo
            // reuses the same list and saved entries instead of recapturing the state left by
            // undo.
            Optional<IValueContainer> currentList = Optional.NotDefined;
            Optional<bool> elementExists = Optional.NotDefined;

            using (State.UndoRedo.StartTransaction("undoredo.list.set.element"))
            {
                // Presumably makes sure the object root exists before the container is changed
                // inside the undoable step.
                EnsureRootElementIsPresent();

                State.UndoRedo.Do(new Undoable(State,
                    () =>
                    {
                        if (!currentList.IsDefined)
                        {
                            if (ValueContainer.Contains(Indexer))
                            {
                                elementExists = true;
                                currentList = Optional<IValueContainer>.Defined(ValueContainer[Indexer] as IValueContainer);

                                foreach (var ix in currentList.Value.GetIndexers())
                                {
                                    // Saved entries let undo put back each original value at its
                                    // original indexer.
                                    valuesSaved.Add(ix, currentList.Value[ix]);
                                    savedIndexers.Add(ix);
                                }
                            }
                            else
                            {
                                elementExists = false;
                                // When no list existed, one is created and linked to a new holder;
                                // undo later deletes it from the container.
                                var holder = ValueContainer.CreateValueParent(Indexer);

                                currentList = Optional<IValueContainer>.Defined(new List(holder.AsObjectElement(), State));
                                holder.Value = (IValue) currentList.Value;
                            }
                        }

                        // Stored again on every redo, because undo may have removed it from the
                        // container.
                        ValueContainer[Indexer] = (IValue) currentList.Value;
                        var temp = new List<int>(savedIndexers);
                        // Entries are deleted from the highest indexer down, so removing one does
                        // not shift the indexers still to be deleted.
                        temp.Reverse();
                        foreach (var ix in temp) currentList.Value.Delete(ix);

                        // New entries keep the indexers they had in the given list.
                        foreach (var ix in newList.GetIndexers())
                        {
                            currentList.Value[ix] = newList[ix];
                        }

                        NotifyValueChanged();
                    },
                    () =>
                    {
                        List<int> indexers = new List<int>(newList.GetIndexers());
                        // Undo also deletes from the end so the indexers of the new entries stay
                        // valid while removing them.
                        indexers.Reverse();
                        foreach (var ix in indexers) currentList.Value.Delete(ix);

                        // Saved entries are restored in their original ascending order.
                        for (var i = 0; i < savedIndexers.Count; i++)
                            currentList.Value[savedIndexers[i]] = valuesSaved[savedIndexers[i]];

                        // A list created by this step is removed entirely, so the container
                        // returns to having nothing at the indexer.
                        if (!elementExists.Value)
                            ValueContainer.Delete(Indexer);

                        NotifyValueChanged();
                    }, "undoredo.list.set.element"));
            }
        }
        #endregion


    }
}
