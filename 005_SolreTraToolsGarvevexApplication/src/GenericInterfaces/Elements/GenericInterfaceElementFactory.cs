using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// A factory for creating GenericInterfaceElements.
    /// </summary>
    internal static class GenericInterfaceElementFactory
    {
        /// <summary>
        /// Mapping of element name to type, allows for more than one possible type for a specific name.
        /// </summary>
        private static OneToManyDictionary<string, Type> nameToTypeMapping;
        /// <summary>
        /// Maps allowed parent types to this object type.
        /// </summary>
        private static OneToManyDictionary<Type, Type> parentTypeMapping;
        /// <summary>
        /// The initializer for this object.
        /// </summary>
        static GenericInterfaceElementFactory()
        {
            nameToTypeMapping = new OneToManyDictionary<string, Type>();
            parentTypeMapping = new OneToManyDictionary<Type, Type>();

            nameToTypeMapping = new OneToManyDictionary<string, Type>();
            // Every type in this assembly is scanned once, so a new element type only needs its
            // attributes to be found.
            typeof(GenericInterfaceElement).Assembly.GetTypes().ToList().ForEach((t) =>
            {
                IEnumerable<Type> parents = t.GetCustomAttributes(typeof(ElementParentAttribute), false).Cast<ElementParentAttribute>().Select(epa => epa.ParentType);
                object[] enames = t.GetCustomAttributes(typeof(ElementNameAttribute), false);
                // Types with no ElementParent attribute still get a key here, with no allowed
                // parents.
                parentTypeMapping.AddRange(t, parents, false);
                foreach (object ename in enames)
                {
                    nameToTypeMapping.Add((ename as ElementNameAttribute).Name, t);
                }
            });
        }
        /// <summary>
        /// Creates a generic interface element from a dom node.
        /// </summary>
        /// <param name="parent">The parent of the to be generic interface element.</param>
        /// <param name="node">The dom node to create the generic interface element from./</param>
        /// <returns>The generic interface element or null if the node is null.</returns>
        public static GenericInterfaceElement Create(GenericInterfaceElement parent, DomNode node)
        {
            if (object.Equals(node, null))
            {
                return null;
            }
            EquatableSet<Type> expectedParentTypes = default(EquatableSet<Type>);
            Type resultType;
            // A name that no type declares makes this lookup fail before the null return below is
            // reached.
            var possibleGenericInterfaceTypes = nameToTypeMapping[node.Name];
            // More than one type for a name, such as "Value" or "Measurement", means the parent
            // type has to decide.
            if (possibleGenericInterfaceTypes.Skip(1).Any())
            {
                resultType = null;
                foreach (Type possibleGenericInterfaceType in possibleGenericInterfaceTypes)
                {

                    if (parentTypeMapping.TryGetValues(possibleGenericInterfaceType, out expectedParentTypes))
                    {
                        foreach (Type expectedParentType in expectedParentTypes)
                        {
                            // The match is on the exact runtime type, so a subclass of a declared
                            // parent will not match; a null parent is compared as null.
                            if (Equals(parent?.GetType(), expectedParentType))
                            {
                                resultType = possibleGenericInterfaceType;
                                break;
                            }
                        }
                    }
                    if (resultType != null)
                    {
                        break;
                    }
                }
                if (resultType == null)
                {
                    // If parent is null here, building this message throws NullReferenceException
                    // instead.
                    throw new InvalidProgramLocationException(string.Format("Multiple {0} implementations support '{1}', but no disambiguating parent type matched '{2}'.", typeof(GenericInterfaceElement), node.Name, parent.GetType().ToString()));
                }
            }
            else
            {
                resultType = possibleGenericInterfaceTypes.FirstOrDefault();
            }
            if (object.Equals(resultType, null))
            {
                return null;
            }
            // Each element type needs a public (GenericInterfaceElement, DomNode) constructor, or
            // this throws.
            return resultType.GetConstructor(new Type[] { typeof(GenericInterfaceElement), typeof(DomNode) }).Invoke(new object[] { parent, node }) as GenericInterfaceElement;
        }
    }
}
