using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;
using IClassValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;


namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A class to handle a <see cref="ListOfProperty"/>'s value during edit.
    /// </summary>
    public class ListOfPropertyHandler : GenericListPropertyHandler
    {
        #region Constructors
        /// <summary>
        /// Create a ListOfPropertyHandler. ValueContainer must contain the indexer where the List should be created, or content will be lost.
        /// </summary>
        /// <param name="parentHandler">PropertyHandler that is holding this child handler, or null if none.</param>
        /// <param name="property">Attributes of the property. Must be an instance of <see cref="ListOfProperty"/></param>
        /// <param name="indexer">The indexer of the list in the <see cref="IValueContainer"/>, or
        /// of the list of elements in the case of a repeated property.</param>
        /// <param name="objectValue">Element that contains the value for this property.</param>
        /// <param name="defaultElementFunc">Function that returns the default element for a give indexer, or null. Must return an ObjectElement when invoked.</param>
        /// <param name="state">State of the current object being edited.</param>
        public ListOfPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, Func<int, IClassValue> defaultElementFunc, State state)
            : base(parentHandler, property, indexer, objectValue, defaultElementFunc, state)
        { }

        /// <summary>
        /// Create a ListOfPropertyHandler. ValueContainer must contain the indexer where the List should be created, or content will be lost.
        /// </summary>
        /// <param name="parentHandler">PropertyHandler that is holding this child handler, or null if none.</param>
        /// <param name="property">Attributes of the property. Must be an instance of <see cref="ListOfProperty"/></param>
        /// <param name="indexer">The indexer of the list in the <see cref="IValueContainer"/>, or
        /// of the list of elements in the case of a repeated property.</param>
        /// <param name="objectValue">Element that contains the value for this property.</param>
        /// <param name="state">State of the current object being edited.</param>
        public ListOfPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
            : base(parentHandler, property, indexer, objectValue, _ => null, state)
        { }
        #endregion  // Constructors

        #region Methods

        ///<inheritdoc/>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.ListOf;

        ///<inheritdoc/>
        public override IValue CreateListType(IValueParent valueParent)
        {
            // A null parent yields a ListOf with no parent element, so the caller must attach it
            // before it becomes part of the object.
            return new Elements.ListOf(valueParent?.AsObjectElement(),State);
        }

        ///<inheritdoc/>
        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();
            var listProp = Property as ListOfProperty;

            // Count is taken once so the failure message reports the size at validation time,
            // before any truncation suggestion runs.
            var size = Count();
            // Properties that are not a ListOfProperty carry no limit, so only the children are
            // validated.
            if (listProp != null)
            {
                // Max count has been exceeded
                if ((listProp.Limit != null) && (listProp.Limit < size))
                {
                    // Exceeding the limit is reported at Error severity, so the list fails
                    // validation.
                    var limitFailure = new Failure("failure.list.of.limit.exceeded", Severity.Error, State.Strings, this, listProp.Limit);
                    // The suggestion removes from the end until Count equals Limit, keeping the
                    // first Limit items; with Limit 3 and 5 items it drops items 4 and 5.
                    limitFailure.AddSuggestions(new Suggestion("suggestion.size.truncate", State.Strings,
                        () =>
                        {
                            while (listProp.Limit < Count()) Items.RemoveAt(Count() - 1);
                        }, listProp.Limit, size));
                    failures.Add(limitFailure);
                }
            }
            // Descend into children objects
            for (int i = 0; i < size; i++)
            {
                // Child failures come after the list's own failure, and an empty list yields only
                // the limit check.
                failures.AddRange(this[i].Validate());
            }

            return failures;
        }
        #endregion
    }
}
