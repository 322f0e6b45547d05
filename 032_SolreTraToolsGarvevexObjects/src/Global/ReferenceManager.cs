/*
 * Keeps a reverse index from each reference value to the set of reference property handlers that
 * currently point at it, so renames and deletions reach those handlers without scanning every
 * object. OnPropertyValueSet moves a handler from its old key to its new key each time its value
 * changes. UpdateReference pushes a new target to every handler under an old key. Delete resets
 * the deleted object's own reference properties, then resets the handlers pointing at its item
 * reference or object identifier. The State passed in supplies the class data that Delete needs.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Global
{
    class ReferenceManager
    {
        /// <summary>
        /// One reference key maps to many handlers; every removal here passes removeEmptyKey so
        /// that a key left with no handlers is dropped.
        /// </summary>
        OneToManyDictionary<Reference, IReferenceProperty> ReferenceMap { get; set; }

        State State { get; set; }

        public ReferenceManager(State state)
        {
            this.State = state;
            ReferenceMap = new OneToManyDictionary<Reference, IReferenceProperty>();
        }

        /// <summary>
        /// Runs lazily as an iterator, so the lookup happens only when the result is enumerated; an
        /// unknown reference yields nothing instead of failing.
        /// </summary>
        public IEnumerable<IReferenceProperty> GetHandlersPointingToReference(Reference reference)
        {
            EquatableSet<IReferenceProperty> set;
            if (ReferenceMap.TryGetValues(reference, out set))
                foreach (var handler in set)
                    yield return handler;
        }

        /// <summary>
        /// The new key is read from the handler itself while the old key comes from the caller, so
        /// this must run after the handler's value has already changed. Fully qualified references
        /// with a null or empty string and BACoid references equal to BACoid.Default are never
        /// indexed, so removal skips them too; external BACoid references are indexed without a
        /// check.
        /// </summary>
        public void OnPropertyValueSet(IReferenceProperty propertyHandler, Reference oldValue)
        {
            if (oldValue != null)
            {
                if (oldValue.Format == ReferenceFormat.FullyQualified)
                {
                    if (!string.IsNullOrEmpty(oldValue.AsFullyQualifiedReference().Value))
                        ReferenceMap.Remove(oldValue, propertyHandler, removeEmptyKey: true);
                }
                else if (oldValue.Format == ReferenceFormat.BACoid)
                {
                    if (oldValue.AsBACoidReference().Value != BACoid.Default)
                        ReferenceMap.Remove(oldValue, propertyHandler, removeEmptyKey: true);
                }
                else if (oldValue.Format == ReferenceFormat.ExternalBACoid)
                {
                    ReferenceMap.Remove(oldValue, propertyHandler, removeEmptyKey: true);
                }
                else
                {
                    new Exception("Unexpected reference format.");
                }
            }

            var newValue = propertyHandler.GetReferenceValue();
            if (newValue != null)
            {
                // For example, a fully qualified reference whose value is "" is not added, so
                // looking up "" later finds no handlers.
                if (newValue.Format == ReferenceFormat.FullyQualified)
                {
                    if (newValue.AsFullyQualifiedReference().Value != null &&
                        newValue.AsFullyQualifiedReference().Value != string.Empty)
                    {
                        ReferenceMap.Add(newValue, propertyHandler);
                    }
                }
                else if (newValue.Format == ReferenceFormat.BACoid)
                {
                    if (newValue.AsBACoidReference().Value != BACoid.Default)
                        ReferenceMap.Add(newValue, propertyHandler);
                }
                else if (newValue.Format == ReferenceFormat.ExternalBACoid)
                {
                    ReferenceMap.Add(newValue, propertyHandler);
                }
                else
                {
                    new Exception("Unexpected reference format.");
                }
            }
        }

        /// <summary>
        /// The handler set is copied to a list first, so the loop is not disturbed if a handler's
        /// update changes the set stored under this key. A null old reference does nothing.
        /// </summary>
        public void UpdateReference(Reference oldReference, Reference newReference)
        {
            if(oldReference != null && ReferenceMap.TryGetValues(oldReference, out var list))
                    list.ToList().ForEach(p=>p.UpdateReference(newReference));
        }
        
        /// <summary>
        /// Handle deleted objects.
        /// </summary>
        public void Delete(Object o)
        {
            // First resets every reference property that the deleted object itself holds, looking
            // up its properties through the class data by class id.
            foreach (var prop in State.ClassData.GetProperties(o.Class.Id.Value))
            {
                if (o.Properties[prop.Id.Value] is IReferenceProperty)
                    (o.Properties[prop.Id.Value] as IReferenceProperty).ClearToDefault();
            }
            // Then resets handlers on other objects that point at this object's item reference
            // string, but only when the object's class declares that property.
            if (State.ClassData.GetProperties(o.Class.Id.Value).Any(p => p.Id == AttributeSet.ItemReference) &&
                ReferenceMap.TryGetValues(new FullyQualifiedReference(o.Properties[AttributeSet.ItemReference].AsString().Value), out var referenceList))
            {
                referenceList.ToList().ForEach(p => p.ClearToDefault());
            }
            // The same is done for handlers that point at the object by its object identifier,
            // again only when the class declares that property.
            if (State.ClassData.GetProperties(o.Class.Id.Value).Any(p => p.Id == AttributeSet.ObjectIdentifier) &&
                ReferenceMap.TryGetValues(new BACoidReference(o.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value), out var bacOidList))
            {
                bacOidList.ToList().ForEach(p => p.ClearToDefault());
            }
        }

        /// <summary>
        /// Remove a property handler.
        /// </summary>
        public void RemoveHandler(IReferenceProperty handler, Reference currentValue)
        {
            // The value passed must be the key the handler was last registered under, because that
            // is the key the removal looks in.
            ReferenceMap.Remove(currentValue, handler, removeEmptyKey: true);
        }
    }
}
