/*
 * Builds element objects from DOM nodes by looking up each node's name in a table that reflection
 * fills from types carrying the element-name attribute. The constructor registers its own
 * assembly, and AddAssembly adds more. Create finds the type for a name and invokes its (parent,
 * node, state) constructor. The generic forms also filter by the requested type. GetElementNames
 * answers the reverse question and caches hits and misses per requested type, so every AddAssembly
 * call should come before it is first used for a type.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    public class ObjectElementFactory
    {
        /// <summary>
        /// Keyed by element name. A name already present makes AddAssembly throw, because
        /// Dictionary.Add rejects duplicate keys.
        /// </summary>
        private readonly Dictionary<string, Type> nameToTypeMapping;

        public ObjectElementFactory()
        {
            nameToTypeMapping = new Dictionary<string, Type>();

            // By default, add in the assembly that ObjectElementFactory is defined in since it contains all
            // the default garvevex types.
            AddAssembly(GetType().Assembly);
        }

        public void AddAssembly(Assembly assembly)
        {
            assembly.GetTypes().ToList().ForEach(t =>
            {
                // Only attributes declared on the type itself count, since inherit is false. A
                // type with several such attributes is registered under each name.
                foreach (var attribute in t.GetCustomAttributes(typeof(ElementNameAttribute), inherit: false))
                {
                    nameToTypeMapping.Add(((ElementNameAttribute)attribute).Name, t);
                }
            });
        }

        /// <summary>
        /// A null node gives null. An unregistered name throws KeyNotFoundException. A type without
        /// the (ObjectElement, DomNode, State) constructor fails on the null returned by
        /// GetConstructor.
        /// </summary>
        public ObjectElement Create(ObjectElement parent, DomNode node, Global.State state) =>
            node == null ? null : (ObjectElement)nameToTypeMapping[node.Name].GetConstructor(
                new Type[] { typeof(ObjectElement), typeof(DomNode), typeof(Global.State) })
                .Invoke(new object[] { parent, node, state });

        /// <summary>
        /// For each requested type, caches every registered name whose type is assignable to it.
        /// GetElementNames fills it lazily.
        /// </summary>
        readonly OneToManyDictionary<Type, string> typeToNameMapping = new OneToManyDictionary<Type, 
            string>(null, null);
        /// <summary>
        /// Remembers requested types that matched no name, so the scan over all names is not
        /// repeated for them.
        /// </summary>
        readonly HashSet<Type> typesWithoutMappedNames = new HashSet<Type>();
        public T Create<T>(ObjectElement parent, DomNode node, Global.State state) 
            where T : ObjectElement
        {
            if (node == null)
                return default;

            // Unlike the non-generic Create, an unregistered name yields null here instead of
            // throwing.
            if (!nameToTypeMapping.TryGetValue(node.Name, out Type type))
                return default;

            // A registered type that is not assignable to T also yields null, so callers can probe
            // a node for a specific kind.
            return typeof(T).IsAssignableFrom(type) 
                ? type.GetConstructor(new Type[] { typeof(ObjectElement), typeof(DomNode), typeof(Global.State) })
                    .Invoke(new object[] { parent, node, state }) as T
                : default;
        }

        /// <summary>
        /// Lazily yields only nodes that produced an element, skipping unknown or mismatched names.
        /// A null sequence yields nothing.
        /// </summary>
        public IEnumerable<T> Create<T> (ObjectElement parent, IEnumerable<DomNode> nodes, Global.State state) 
            where T : ObjectElement
        {
            if (nodes == null)
                yield break;

            foreach (var node in nodes)
            {
                var result = Create<T>(parent, node, state);
                if (result != null)
                    yield return result;
            }
        }

        // Handles the fact that sometimes element names are mapped to derived types instead of the expected
        // base type, so all names whose types derive from the requested type are returned.
        public IEnumerable<string> GetElementNames<T>()
        {
            var type = typeof(T);
            if (typeToNameMapping.TryGetValues(type, out EquatableSet<string> results))
                return results;

            if (typesWithoutMappedNames.Contains(type))
                return Enumerable.Empty<string>();

            foreach (var kvp in nameToTypeMapping)
            {
                if (type.IsAssignableFrom(kvp.Value))
                    typeToNameMapping.Add(type, kvp.Key);
            }

            if (typeToNameMapping.TryGetValues(type, out results))
                return results;

            typesWithoutMappedNames.Add(type);

            return Enumerable.Empty<string>();
        }
    }
}
