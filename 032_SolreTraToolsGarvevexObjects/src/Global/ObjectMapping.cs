using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Global
{
    /// <summary>
    /// A mapping from an identifier to an object.
    /// </summary>
    public class ObjectMapping<T>
    {
        /// <summary>
        /// The mapping function derives an identifier from each object. Identifiers are computed
        /// once, on Add, and are not recomputed afterwards.
        /// </summary>
        public ObjectMapping(Func<Object, T> mapping)
        {
            this.objects = new Dictionary<T, Object>();
            this.reverse = new Dictionary<Object, T>();
            this.mappingFunction = mapping;
        }

        /// <summary>
        /// Add an object to the mapping.
        /// </summary>
        public void Add(Object obj)
        {
            // Adding an object whose identifier already exists replaces the forward entry. The
            // reverse entry of the earlier object is left in place, so the two dictionaries can
            // disagree.
            var ident = mappingFunction(obj);
            this.objects[ident] = obj;
            this.reverse[obj] = ident;
        }

        /// <summary>
        /// Remove an object from the mapping.
        /// </summary>
        public void Remove(T identifier)
        {
            // The lookup throws KeyNotFoundException when the identifier is not registered, so
            // call Contains first when the identifier may be absent.
            this.reverse.Remove(objects[identifier]);
            this.objects.Remove(identifier);
        }

        /// <summary>
        /// Remove an object from the mapping.
        /// </summary>
        public void Remove(Object obj)
        {
            // This throws KeyNotFoundException when the object was never added.
            this.objects.Remove(reverse[obj]);
            this.reverse.Remove(obj);
        }

        /// <summary>
        /// Get an object from the mapping by its identifier.
        /// </summary>
        public Object this[T identifier]
        {
            // An unknown identifier returns null rather than throwing.
            get
            {
                if (!objects.ContainsKey(identifier))
                    return null;
                return objects[identifier];
            }
        }

        /// <summary>
        /// Get an object's identifier from the mapping.
        /// </summary>
        public T this[Object obj]
        {
            // An unregistered object returns default(T), which for reference-type identifiers is
            // null. That cannot be told apart from an object mapped to a default identifier.
            get
            {
                if (!reverse.ContainsKey(obj))
                    return default(T);
                return reverse[obj];
            }
        }

        /// <summary>
        /// Get an object from the mapping by its identifier.
        /// </summary>
        public Object Get(T identifier)
        {
            return this[identifier];
        }

        /// <summary>
        /// Get an object's identifier from the mapping.
        /// </summary>
        public T Get(Object obj)
        {
            return this[obj];
        }

        /// <summary>
        /// Determines whether the specified identifier is registered in the mapping.
        /// </summary>
        /// <param name="identifier">The identifier.</param>
        /// <returns>
        ///   <c>true</c> if it does; <c>false</c> otherwise.
        /// </returns>
        public bool Contains(T identifier)
        {
            return this.objects.ContainsKey(identifier);
        }

        /// <summary>
        /// Determines whether the specified object is registered in the mapping.
        /// </summary>
        /// <param name="obj">The object.</param>
        /// <returns>
        ///   <c>true</c> if it does; <c>false</c> otherwise.
        /// </returns>
        public bool Contains(Object obj)
        {
            return this.reverse.ContainsKey(obj);
        }

        private Dictionary<T, Object> objects;

        private Dictionary<Object, T> reverse;

        private Func<Object, T> mappingFunction;
    }
}
