/*
 * Builds, from an object class, a dictionary of property handlers keyed by property id, and
 * exposes them for lookup, enumeration, export and import. The constructor keeps only properties
 * that have an id, are configurable or archivable, and pass a caller filter. It creates each
 * handler through the shared state's handler factory. Export methods turn handlers into Property
 * elements and can copy each value into a parent object. Import methods take Property elements or
 * DOM nodes, check each id, and then set, clear or only verify the handler's value. Validation
 * gathers failures from all handlers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// An object that holds a set of Garvevex properties that exist and supported on an object.
    /// </summary>
    public class PropertySet : IValidatable, IEnumerable<PropertyHandler>
    {
        private Object
            Parent
        { get; set; }

        private Classes.Elements.ObjectClass
            Class
        { get; set; }

        private Elements.Object
            Object
        { get; set; }

        /// <summary>
        /// Shared state supplied at construction. Its HandlerFactory creates the handlers, its
        /// UndoRedo wraps batch imports in a transaction, and it is passed to every Property and
        /// Data element built here.
        /// </summary>
        private State
            State
        { get; set; }

        /// <summary>
        /// Handlers keyed by property id. The constructor fills it once, and every lookup,
        /// existence check, enumeration and validation here reads from it.
        /// </summary>
        private Dictionary<AttributeSet, PropertyHandler>
            PropertyHandlers;

        /// <summary>
        /// Initializes the property set by reading the given parent class, filtering the properties, and creating property handlers.
        /// </summary>
        /// <param name="propertyFilter">A filter supplied by the object factory (or someone calling the constructor) to determine which properties are valid or not for the particular device. Example: AV doesn't have write priority properties and in that instance, this function would return false when given one of those properties.</param>
        public
            PropertySet

            (

            Object
                parent

            , Classes.Elements.ObjectClass
                parentClass

            , Elements.Object
                objekt

            , State
                state

            , Func<AttributeSet, bool>
                propertyFilter

            )
        {
            State =
                state;

            Parent =
                parent;

            Object =
                objekt;

            PropertyHandlers =
                new Dictionary<AttributeSet, PropertyHandler>();

            // Each property of the class is checked in turn, and the first rule it fails skips it.
            // If two properties share an id, the later one overwrites the earlier handler.
            foreach (var p in parentClass.GetProperties())
            {
                // can't do anything w/o ids
                if (!p.Id.HasValue)
                {
                    // Without an id there is no dictionary key, so the property is dropped.
                    continue;
                }

                // blatantly not configurable
                if (!p.Configurable.HasValue || !p.Configurable.Value)
                {
                    // but may be archivable
                    if (!p.Archive.HasValue)
                    {
                        // A property whose Configurable is null or false is kept only if Archive
                        // is explicitly true. For example, Configurable=false with Archive=true is
                        // kept, while Configurable=null with Archive null or false is skipped.
                        continue;
                    }
                    else if (!p.Archive.Value)
                    {
                        continue;
                    }
                }

                // try filtering
                if (!propertyFilter(p.Id.Value))
                {
                    // The filter runs only on properties that passed the id and
                    // configurable/archive checks, and it receives the property id.
                    continue;
                }

                // try creating the default delegate
                Func<int, Classes.Elements.IValue>
                    defaultDelegate =
                        null;

                // When the class gives no default, the delegate stays null and the factory
                // receives null.
                if (p.DefaultValue != null)
                {
                    // The delegate ignores its int argument and always returns the same
                    // DefaultValue from the class property.
                    defaultDelegate =
                        (_) => p.DefaultValue;
                }

                // finally, if everything else was valid, create the property handler
                PropertyHandlers[p.Id.Value] =
                    state.HandlerFactory.Create

                    (

                    new PropertyHandlerPattern(p)

                    , null

                    , (int) p.Id.Value


                    , p.UniqueProperty?.Property

                    , defaultDelegate

                    , objekt

                    , state

                    );
            }
        }

        // ==============================================================================================================
        // INDEXER
        // ==============================================================================================================

        /// <summary>
        /// Indexer that gets a property handler based upon a property id.
        /// </summary>
        public PropertyHandler
            this
            [
            AttributeSet
                propertyId
            ]
        {
            get
            {
                PropertyHandler
                    handler =
                        null;

                // TryGetValue leaves handler null for an unknown id, so this indexer returns null
                // instead of throwing. Both SetFromElements and SetFromElement rely on that null
                // to report unknown properties.
                PropertyHandlers.TryGetValue
                (
                    propertyId

                    , out handler
                );

                return
                    handler;
            }
        }

        /// <summary>
        /// Indexer that gets a property handler based upon a property id.
        /// </summary>
        public PropertyHandler
            this
            [
            int
                propertyId
            ]
            =>
            this
                [(AttributeSet) (ushort) propertyId];

        // ==============================================================================================================
        // INTERFACE IMPLEMENTATIONS METHODS
        // ==============================================================================================================

        public IEnumerator<PropertyHandler>
            GetEnumerator
            ()
            =>
            PropertyHandlers.Values.GetEnumerator();

        /// <summary>
        /// Both enumerators yield the handler values in the dictionary's enumeration order; the
        /// keys are not exposed.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            =>
            PropertyHandlers.Values.GetEnumerator();

        // ==============================================================================================================
        // EXTRACTION FUNCTIONS
        // ==============================================================================================================

        public Property
            GetPropertyElement
            (
            AttributeSet
                propertyId
            , Elements.Object
                optionalParent =
                    null
            )
            =>
            GetPropertyElement
            (
                (int) propertyId
            , optionalParent
            );

        /// <summary>
        /// Builds a Property element for one handled id. It rejects an id with no handler, creates
        /// the Property and its Data, fills the value from the handler, and can mirror the value
        /// onto optionalParent. The int is cast to ushort before lookup, so in an unchecked context
        /// only its low 16 bits select the id. The AttributeSet overload casts to int and ends
        /// here.
        /// </summary>
        public Property
            GetPropertyElement
            (
            int
                propertyId
            , Elements.Object
                optionalParent =
                    null
            )
        {
            // The check comes first so a missing id throws an ArgumentValueException naming
            // propertyId. Otherwise the indexer's null would fail later as a
            // NullReferenceException on GetElement.
            if (!PropertyHandlers.ContainsKey((AttributeSet) (ushort) propertyId))
            {
                throw new ArgumentValueException<int>
                    (

                    "propertyId"

                    , propertyId

                    , "The property " +
                      propertyId.AsString() +
                      " does not exist on this object."
                    );
            }

            // The Property's parent is optionalParent, which may be null. Its Id is the same
            // ushort-cast id used for the lookup.
            var
                element =
                    new Property
                        (
                        optionalParent

                        , State
                        )
                    {
                        Id =
                            (AttributeSet) (ushort) propertyId
                    };

            // Data is created with the element as its owner before the value is requested, because
            // the handler's GetElement receives this Data.
            element
                .Data =
                    new Data
                        (
                            element

                            , State
                        );

            // The handler's result is cast through object to IValue, so a result that is not an
            // IValue fails at runtime with InvalidCastException.
            element
                .Data
                .Value =
                    (IValue) (object)
                        this
                            [propertyId]
                            .GetElement
                            (element.Data);

            // When a parent is given, the same value is also written into the parent under the int
            // id, so exporting an element also updates that object.
            if (optionalParent != null)
            {
                optionalParent[propertyId] =
                    element.Data.Value;
            }

            return
                element;
        }

        /// <summary>
        /// Shorthand that accepts every handled id by passing an always-true predicate to the
        /// predicate overload.
        /// </summary>
        public IEnumerable<Property>
            GetPropertyElements
            (
            Elements.Object
                optionalParent =
                    null
            , bool
                includeDefaultValues =
                    false
            )
            =>
            GetPropertyElements
            (
                optionalParent

                , includeDefaultValues


                , _ =>
                    true
            );

        /// <summary>
        /// Turns the params array into a sequence for the IEnumerable overload, which checks the
        /// ids and keeps them in the given order.
        /// </summary>
        public IEnumerable<Property>
            GetPropertyElements
            (
            Elements.Object
                optionalParent
            , bool
                includeDefaultValues
            , params
            AttributeSet[]
                propertyIds
            )
            =>
            GetPropertyElements
            (
                optionalParent

                , includeDefaultValues


                , propertyIds
                    .AsEnumerable()
            );

        /// <summary>
        /// Makes two passes over propertyIds. The first pass throws on the first id with no
        /// handler, so when any id is bad no element is built and no parent is touched. The second
        /// pass builds the elements in the given order, and a repeated id yields a repeated
        /// element. The sequence is enumerated twice.
        /// </summary>
        public IEnumerable<Property>
            GetPropertyElements
            (
            Elements.Object
                optionalParent
            , bool
                includeDefaultValues
            , IEnumerable<AttributeSet>
                propertyIds
            )
        {
            // validate given property ids
            foreach (var
                propertyId
                in
                propertyIds
            )
            {
                if (!PropertyHandlers.ContainsKey(propertyId))
                {
                    throw new ArgumentValueException<AttributeSet>
                    (

                    "propertyIds"

                    , propertyId

                    , "The property " +
                      propertyId.AsString() +
                      " does not exist on this object."
                    );
                }
            }

            // store them into a list
            var
                elements =
                    new List<Property>();

            foreach (var
                propertyId
                in
                propertyIds
            )
            {
                // Handlers reporting IsDefault are left out unless includeDefaultValues is true.
                // For example, ids {A, B} with B at its default and the flag false yield only A's
                // element.
                if (!includeDefaultValues &&
                    PropertyHandlers[propertyId].IsDefault)
                {
                    continue;
                }

                // Each element goes through GetPropertyElement, which repeats the existence check
                // and writes to optionalParent when one is given.
                elements.Add
                    (
                    GetPropertyElement
                        (
                            propertyId

                            , optionalParent
                        )
                    );
            }

            return
                elements
                    .Wrap();
        }

        /// <summary>
        /// Walks every handler instead of a given list, so the output follows the dictionary's
        /// enumeration order and no unknown-id exception can occur. A null predicate is replaced by
        /// one that accepts every id.
        /// </summary>
        public IEnumerable<Property>
            GetPropertyElements
            (
            Elements.Object
                optionalParent
            , bool
                includeDefaultValues
            , Func<AttributeSet, bool>
                propertyPredicate
            )
        {
            // default return true function
            propertyPredicate =
                propertyPredicate ?? (_ => true);

            // store them into a list
            var
                elements =
                    new List<Property>();

            foreach (var
                kvp
                in
                PropertyHandlers
            )
            {
                // The default check runs before the predicate, so when defaults are excluded the
                // predicate is never asked about default handlers.
                if (!includeDefaultValues &&
                    kvp.Value.IsDefault)
                {
                    continue;
                }

                if (!propertyPredicate
                    (
                    kvp.Key
                    ))
                {
                    continue;
                }

                elements.Add
                    (
                    GetPropertyElement
                        (
                            kvp.Key

                            , optionalParent
                        )
                    );
            }

            return
                elements
                    .Wrap();
        }

        /// <summary>
        /// Imports a batch in two phases. First each Property is checked and its id parsed, and any
        /// failure throws before any handler changes. Then the collected entries are applied inside
        /// one undo/redo transaction. Ids 32527 and 75 are never applied: they are only compared
        /// with the handler's current value, and a mismatch throws.
        /// </summary>
        public void
            SetFromElements
            (
            IEnumerable<Property>
                properties
            )
        {
            // prepare/gather the given properties
            var
                prepared =
                    new List<Tuple<Property, int, PropertyHandler>>();

            foreach (var
                p
                in
                properties
            )
            {
                // null checks
                if (p == null)
                {
                    // A null entry stops the whole batch; p is null here, so the exception carries
                    // a null value.
                    throw new ArgumentValueException<Property>
                        (

                        "properties"

                        , p

                        , "Parameter properties contains a null property."
                        );
                }

                // string checks
                var
                    strPropertyId =
                        p
                            .Attributes
                            ["id"];

                if (!strPropertyId.TryToInt32
                    (
                        out int
                        propertyId
                    )
                )
                {
                    // The raw attribute text is reported as the invalid value, so the message
                    // shows exactly what failed to parse.
                    throw new ArgumentValueException<string>
                        (

                        "properties"

                        , strPropertyId

                        , "Invalid id attribute on a property. The value '" +
                          strPropertyId +
                          "' could not be parsed into an integer."
                        );
                }

                // getting handler
                var
                    handler =
                        this
                            [propertyId];

                // Uses the null-returning indexer, so an id outside the constructor's filtered set
                // is rejected here.
                if (handler == null)
                {
                    throw new ArgumentValueException<int>
                        (

                        "properties"

                        , propertyId

                        , "The property " +
                          strPropertyId +
                          " does not exist on this object."
                        );
                }

                // special case for tbUserString:32527
                // don't need to set it, allowed to be exported/imported
                // but we want to check to make sure they aren't trying
                // to change it to something else
                if (propertyId ==
                    32527)
                {
                    // A missing Data or a value that is not a String both give null here and fall
                    // to the else branch, which throws.
                    var
                        valueAsString =
                            p
                                .Data
                                ?.Value
                                as Elements.String;

                    if (valueAsString != null)
                    {
                        // object.Equals compares Content with handler.Value, so the types must
                        // match as well as the text. A matching string passes but is not added to
                        // prepared.
                        if (!Equals
                                (
                                    valueAsString
                                        .Content

                                    , handler
                                        .Value
                                ))
                        {
                            throw new ArgumentValueException<string>
                            (

                            "properties"

                            , valueAsString
                                .Content

                            , string.Format

                                (

                                "Invalid value for property {0}. The provided value ({1}) must be the same as the current value ({2})."

                                , strPropertyId

                                , valueAsString
                                    .Content

                                , handler
                                    .Value
                                )
                            );
                        }
                    }
                    else
                    {
                        // Reached when the value is absent or is not a String; the message reports
                        // the handler's current value.
                        throw new ArgumentValueException<int>
                            (

                            "properties"

                            , propertyId

                            , string.Format

                                (

                                "Invalid value for property {0}. The provided value must be a string and be equal to the current value ({1})."

                                , strPropertyId

                                , handler
                                    .Value
                                )
                            );
                    }
                }
                else if (propertyId ==
                         75)
                {
                    // A missing Data or a value that is not a BACoid gives null and ends in the
                    // else branch's exception.
                    var
                        valueAsBACoid =
                            p
                                .Data
                                ?.Value
                                as Elements.BACoid;

                    if (valueAsBACoid != null)
                    {
                        // Both parts must match the handler's BACoid: the Id, and the Content as
                        // text against the current Instance formatted with AsString. Either
                        // mismatch throws; a full match passes, and the property is still not
                        // added to prepared.
                        if (Equals
                                (
                                    valueAsBACoid
                                        .Id

                                    , handler
                                        .AsBACoid()
                                        .Value
                                        .Id
                                )
                            == false
                            ||
                            Equals
                                (
                                    valueAsBACoid
                                        .Content

                                    , handler
                                        .AsBACoid()
                                        .Value
                                        .Instance
                                        .AsString()
                                )
                            == false
                        )
                        {
                            // Builds the reported value as id:content, using the literal text null
                            // when Id is missing. For example, an absent Id with Content "5" gives
                            // null:5.
                            var
                                idStr =
                                    valueAsBACoid
                                        .Id
                                        .HasValue == false

                                        ? "null"

                                        : valueAsBACoid
                                            .Id
                                            .Value
                                            .AsString();

                            var
                                value =
                                    idStr +
                                    ":" +
                                    valueAsBACoid.Content;

                            throw new ArgumentValueException<string>
                            (

                            "properties"

                            , value


                            , string.Format

                                (

                                "Invalid value for property {0}. The provided value ({1}) must be the same as the current value ({2})."

                                , strPropertyId

                                , value

                                , handler
                                    .Value
                                )
                            );
                        }
                    }
                    else
                    {
                        throw new ArgumentValueException<int>
                            (

                            "properties"

                            , propertyId

                            , string.Format

                                (

                                "Invalid value for property {0}. The provided value must be a BACoid and be equal to the current value ({1})."

                                , strPropertyId

                                , handler
                                    .Value
                                )
                            );
                        }
                }
                else
                {
                    // prepare the Property to be set
                    prepared.Add
                    (
                        Tuple.Create
                        (
                            p

                            , propertyId

                            , handler
                        )
                    );
                }
            }

            // Only entries that passed the first phase reach here, and they are applied in input
            // order inside one transaction. The transaction is disposed when the block ends,
            // including when SetElement throws part way through.
            using (var
                transaction =
                    State
                        .UndoRedo
                        .StartTransaction
                            (
                            "undoredo.properties.set.elements"
                            )
            )
            {
                foreach (var
                    tuple
                    in
                    prepared
                )
                {
                    var
                        element =
                            tuple.Item1;

                    // id is the handler taken from the tuple's third item.
                    var
                        id =
                            tuple.Item3;

                    // An element with no Data or a null value clears the handler to its default
                    // instead of setting anything, so leaving out a value means a reset.
                    if (element.Data == null ||
                        element.Data.Value == null)
                    {
                        id.ClearToDefault();
                        continue;
                    }

                    id.SetElement
                        (
                        element.Data.Value
                        );
                }
            }
        }

        /// <summary>
        /// Converts every node into a Property with a null parent before any check runs. It then
        /// passes the whole list to the Property overload, so the same validate-then-apply flow
        /// covers the batch.
        /// </summary>
        public void
            SetFromElements
            (
            IEnumerable<SolreTra.Tools.Useful.DataStructures.DomNode>
                nodes
            )
        {
            List<Elements.Property>
                properties =
                    new List<Property>();

            foreach (var node in nodes)
            {
                var
                    p =
                        new ObjectElementFactory()

                            .Create<Property>
                                (
                                    null
                                    , node
                                    , State
                                );

                properties.Add(p);
            }

            SetFromElements(properties);
        }

        /// <summary>
        /// Applies one Property with the same checks as the batch overload, but without an
        /// undo/redo transaction. The item-reference and object-identifier properties are only
        /// compared with the current value: a match returns without setting anything, and a
        /// mismatch or a wrong value type throws.
        /// </summary>
        public void
            SetFromElement
            (
            Property
                property
            )
        {
            property.ThrowOnNullArgument
                (
                    nameof(property)
                );

            var
                strPropertyId =
                    property.Attributes["id"];

            if (!strPropertyId.TryToInt32
            (
                out int propertyId)
            )
            {
                throw new ArgumentValueException<string>
                (
                    nameof(property)
                    ,
                    strPropertyId
                    ,
                    "Invalid id attribute on the given property. The value '" + strPropertyId + "' could not be parsed into an integer."
                );
            }

            var
                h =
                    this
                        [propertyId];

            if (h == null)
            {
                throw new ArgumentValueException<int>
                (
                    nameof(property),
                    propertyId,
                    "The property " + strPropertyId + " does not exist on this object."
                );
            }

            if (propertyId == (int)AttributeSet.ItemReference)
            {
                var
                    txt =
                        property.Data?.Value as Elements.String;

                if (txt != null)
                {
                    // object.Equals compares the content with the handler's value. A match returns
                    // early, so this property is never written.
                    if (!Equals(txt.Content, h.Value))
                    {
                        throw new ArgumentValueException<string>
                        (
                            nameof(property)
                            ,
                            txt.Content,
                            string.Format(
                                "Invalid value for property {0}. The provided value ({1}) must be the same as the current value ({2}).",
                                strPropertyId, txt.Content, h.Value)
                        );
                    }

                    return;
                }

                throw new ArgumentValueException<int>
                (
                    nameof(property)
                    ,
                    propertyId
                    ,
                    string.Format(
                        "Invalid value for property {0}. The provided value must be a string and be equal to the current value ({1}).",
                        strPropertyId, h.Value)
                );
            }

            if (propertyId == (int)AttributeSet.ObjectIdentifier)
            {
                var
                    baId =
                        property.Data?.Value as Elements.BACoid;

                if (baId != null)
                {
                    // Both the BACoid Id and its Content, as text, must match the handler's
                    // current BACoid Id and Instance.
                    if (Equals(baId.Id, h.AsBACoid().Value.Id) == false ||
                        Equals(baId.Content, h.AsBACoid().Value.Instance.AsString()) == false)
                    {
                        var
                            idStr =
                                baId.Id.HasValue == false
                                    ?
                                    "null"
                                    :
                                    baId.Id.Value.AsString();

                        var
                            value =
                                idStr + ":" + baId.Content;

                        throw new ArgumentValueException<string>
                        (
                            nameof(property)
                            ,
                            value,
                            string.Format(
                                "Invalid value for property {0}. The provided value ({1}) must be the same as the current value ({2}).",
                                strPropertyId, value, h.Value)
                        );
                    }

                    return;
                }

                throw new ArgumentValueException<int>
                (
                    nameof(property)
                    ,
                    propertyId
                    ,
                    string.Format(
                        "Invalid value for property {0}. The provided value must be a BACoid and be equal to the current value ({1}).",
                        strPropertyId, h.Value)
                );
            }

            // No Data or a null value resets the handler to its default, as the batch overload
            // does.
            if (property.Data == null ||
                property.Data.Value == null)
            {
                h.ClearToDefault();
                return;
            }

            h.SetElement(property.Data.Value);
        }

        /// <summary>
        /// Builds the Property from the node with a null parent through ObjectElementFactory, then
        /// applies it with the single-property overload.
        /// </summary>
        public void
            SetFromElement
            (
            SolreTra.Tools.Useful.DataStructures.DomNode
                propertyNode
            )
        {
            SetFromElement
                (
                    new ObjectElementFactory()

                        .Create<Property>
                            (
                                null
                                , propertyNode
                                , State
                            )
                );
        }

        /// <summary>
        /// Flattens the failure lists of every handler into one list. The list is empty when no
        /// handler reports a failure or when there are no handlers.
        /// </summary>
        public List<Failure>
            Validate
            (
            )
            =>
            PropertyHandlers
                .SelectMany
                ((kvp) =>
                    kvp
                        .Value
                        .Validate()
                ).ToList();
    }
}
