/*
 * Builds element objects from DOM nodes by looking up each node's name in a table. The table is
 * filled once, on first use, from every class in this assembly that carries ElementNameAttribute.
 * The non-generic Create returns whatever type is registered for the name. The generic one returns
 * null unless the registered type is exactly the requested one, and the sequence overload streams
 * only those matches. Each element type needs a public constructor taking a parent element and a
 * node.
 */
using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    public static class ClassDataElementFactory
    {
        /// <summary>
        /// Maps element names to types; a second class claiming a name already in use makes Add
        /// throw, which fails the type initializer.
        /// </summary>
        private static Dictionary<string, Type> nameToTypeMapping;

        static ClassDataElementFactory()
        {
            nameToTypeMapping = new Dictionary<string, Type>();

            typeof(ClassDataElementFactory).Assembly.GetTypes().ToList().ForEach(t =>
            {
                foreach (var customAttribute in t.GetCustomAttributes(typeof(ElementNameAttribute), false))
                {
                    nameToTypeMapping.Add(((ElementNameAttribute)customAttribute).Name, t);
                }
            });
        }

        public static ClassDataElement Create(ClassDataElement parent, DomNode node)
        {
            if (node == null)
            {
                return null;
            }
            else
            {
                // A node name missing from the table throws KeyNotFoundException rather than
                // returning null.
                return (ClassDataElement)nameToTypeMapping[node.Name].GetConstructor(new Type[] { typeof(ClassDataElement), typeof(DomNode) }).Invoke(new object[] { parent, node });
            }
        }

        public static T Create<T>(ClassDataElement parent, DomNode node) where T : ClassDataElement
        {
            if (node == null)
            {
                return null;
            }
            else
            {
                var type = nameToTypeMapping[node.Name];
                if (type != typeof(T))
                {
                    return null;
                }
                else
                {
                    return type.GetConstructor(new Type[] { typeof(ClassDataElement), typeof(DomNode) }).Invoke(new object[] { parent, node }) as T;
                }
            }
        }

        public static IEnumerable<T> Create<T>(ClassDataElement parent, IEnumerable<DomNode> nodes) where T : ClassDataElement
        {
            if (nodes == null)
            {
                yield break;
            }

            foreach (var node in nodes)
            {
                T instance = Create<T>(parent, node);
                if (instance != null)
                {
                    yield return instance;
                }
            }
        }
    }
}
