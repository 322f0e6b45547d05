using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Validations;

using System;
using System.Collections.Generic;
using System.Linq;
using Property = SolreTra.Tools.Garvevex.Objects.Elements.Property;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// A BACnet object container.
    /// </summary>
    public class Object : IValidatable, IEquatable<Object>
    {
        #region Attributes

        /// <summary>
        /// The reference state this object is bound to
        /// </summary>
        private State state;

        #endregion

        #region Properties

        /// <summary>
        /// The class.
        /// </summary>
        public ObjectClass Class { get; }

        /// <summary>
        /// The element.
        /// </summary>
        public Elements.Object Element { get; }

        /// <summary>
        /// The properties.
        /// </summary>
        public PropertySet Properties { get; }

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="objectClass">Class.</param>
        /// <param name="obj">Object.</param>
        /// <param name="state">State.</param>
        /// <param name="propertyFilter">Optional property filter.</param>
        public Object(ObjectClass objectClass, Elements.Object obj, State state, Func<AttributeSet, bool> propertyFilter = null)
        {
            // A null filter becomes one that accepts every property, so PropertySet never has to
            // test for a missing filter.
            propertyFilter = propertyFilter ?? (x => true);
            this.state = state;
            Class = objectClass;
            Element = obj;
            // The property set is built before the object registers with the state, so the state
            // never holds an object whose Properties is still null.
            Properties = new PropertySet(this, Class, Element, state, propertyFilter);

            // Every constructed object registers itself with its state; Delete is the matching
            // step that removes it.
            state.AddObject(this);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Validate the object.
        /// </summary>
        /// <returns>Empty list or a list of failures.</returns>
        public List<Failure> Validate()
            => Properties.Validate();

        /// <summary>
        /// Delete object. Set clear references to true when the object is known to have been deleted in the device.
        /// </summary>
        /// <param name="clearReferences">True to clear self references found on external devices.</param>
        public void Delete(bool clearReferences)
        {
            // The state drops the object first, and only then is the element detached from its
            // parent's item list.
            state.RemoveObject(this, clearReferences);
            // An element whose parent is not an Objects container stays where it is; only the
            // state entry is removed.
            if (Element.Parent is Elements.Objects parent)
            {
                parent.Items.Remove(Element);
            }
        }

        /// <summary>
        /// Set structure from xml element content.
        /// </summary>
        /// <param name="objectElement">The element.</param>
        /// <param name="propertyPredicate">Optional predicate to subset all properties.</param>
        public void SetFromElement(Elements.Object objectElement, Func<AttributeSet, bool> propertyPredicate = null)
        {
            IEnumerable<Property> properties = objectElement.Items;
            if (propertyPredicate != null)
            {
                // Properties without an Id are dropped whenever a predicate is given, because the
                // predicate can only be applied to an Id; with no predicate they are all passed
                // on.
                properties = properties.Where(property => property.Id.HasValue && propertyPredicate(property.Id.Value));
            }
            Properties.SetFromElements(properties);
        }

        /// <summary>
        /// Generate element.
        /// </summary>
        /// <param name="optionalParent">Optional parent (added to Items collection).</param>
        /// <param name="includeDefaultValues">Optionally include default values for array and list containers.</param>
        /// <returns>Object element.</returns>
        public Elements.Object GetElement(Elements.Objects optionalParent = null, bool includeDefaultValues = false)
            => GetElement(optionalParent, includeDefaultValues, _ => true);

        /// <summary>
        /// Generate element.
        /// </summary>
        /// <param name="optionalParent">Optional parent (added to Items collection).</param>
        /// <param name="includeDefaultValues">Optionally include default values for array and list containers.</param>
        /// <param name="propertyIds">Optional subset of property ids to include covering only standard properties.</param>
        /// <returns>Object element.</returns>
        public Elements.Object GetElement(Elements.Objects optionalParent, bool includeDefaultValues, params AttributeSet[] propertyIds)
             => GetElement(optionalParent, includeDefaultValues, propertyIds.AsEnumerable());

        /// <summary>
        /// Generate element.
        /// </summary>
        /// <param name="optionalParent">Optional parent (added to Items collection).</param>
        /// <param name="includeDefaultValues">Optionally include default values for array and list containers.</param>
        /// <param name="propertyIds">Optional subset of property ids to include covering only standard properties.</param>
        /// <returns>Object element.</returns>
        public Elements.Object GetElement(Elements.Objects optionalParent, bool includeDefaultValues, IEnumerable<AttributeSet> propertyIds)
        {
            // A new element is always built, so the object's own Element is never shared with or
            // moved under the given parent.
            Elements.Object result = new Elements.Object(optionalParent, state);
            // The source element's attributes are copied onto the new element before any property
            // elements are added.
            result.Attributes.AddRange(Element.Attributes);

            if (optionalParent != null)
            {
                // The new element is added to the parent's items as well as having the parent
                // passed to its constructor, so the parent lists it as a child.
                optionalParent.Items.Add(result);
            }

            Properties.GetPropertyElements(result, includeDefaultValues, propertyIds);

            return result;
        }

        /// <summary>
        /// Generate element.
        /// </summary>
        /// <param name="optionalParent">Optional parent (added to Items collection).</param>
        /// <param name="includeDefaultValues">Optionally include default values for array and list containers.</param>
        /// <param name="propertyPredicate">A predicate that will be only include matching properties.</param>
        /// <returns>Object element.</returns>
        public Elements.Object GetElement(Elements.Objects optionalParent, bool includeDefaultValues, Func<AttributeSet, bool> propertyPredicate)
        {
            // This overload follows the same steps as the id-subset one and differs only in how
            // properties are selected.
            Elements.Object result = new Elements.Object(optionalParent, state);
            result.Attributes.AddRange(Element.Attributes);

            if (optionalParent != null)
            {
                optionalParent.Items.Add(result);
            }

            Properties.GetPropertyElements(result, includeDefaultValues, propertyPredicate);

            return result;
        }

        /// <summary>
        /// Equals.
        /// </summary>
        /// <param name="obj">Object.</param>
        /// <returns>Equals state.</returns>
        public override bool Equals(object obj)
            => obj is Object other && Equals(other);

        /// <summary>
        /// Get hash code.
        /// </summary>
        /// <returns>Hash code.</returns>
        public override int GetHashCode()
        {
            // This is the reference-based hash, while Equals compares class and property values,
            // so two objects that are equal can still produce different hash codes.
            return base.GetHashCode();
        }

        #endregion

        /// <summary>
        /// Equals.
        /// </summary>
        /// <param name="other">Other object.</param>
        /// <returns>true if equal.</returns>
        public bool Equals(Object other)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }

            if (other is null)
            {
                return false;
            }

            // Objects of different classes never count as equal, whatever their property values.
            if (Class.Id != other.Class.Id)
            {
                return false;
            }

            // The two property sets must hold exactly the same indexers. For example, sets {1,2}
            // and {1,2,3} have an intersection of 2, which does not match the count of 3, so the
            // method returns false.
            var intersection = this.Properties.Select(ph => ph.Indexer).Intersect(other.Properties.Select(ph => ph.Indexer));
            var intersectionCount = intersection.Count();
            // This assumes the indexers within each property set are distinct, because Intersect
            // removes duplicates before the count is taken.
            if (intersectionCount != this.Properties.Count() || intersectionCount != other.Properties.Count())
            {
                return false;
            }

            foreach (int propId in intersection)
            {
                // The values are read as dynamic, but the static object.Equals below still does
                // the comparison, so two nulls count as equal and a null against a non-null does
                // not.
                dynamic value = this.Properties[propId].Value;
                dynamic otherValue = other.Properties[propId].Value;
                if (!Equals(value, otherValue))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Clean the properties that refer to self by an external network number and address.
        /// </summary>
        public bool Prune()
        {
            var cleaned = false;

            // Every handler is pruned and none is skipped; the result is true if at least one
            // handler changed anything.
            foreach (var ph in Properties)
            {
                if (ph.Prune())
                {
                    cleaned = true;
                }
            }

            return cleaned;
        }
    }
}
