using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.Extensions
{
    /// <summary>
    /// Collection of extensions to help make methods more readable.
    /// </summary>
    public static class HelperExtensions
    {
        /// <summary>
        /// Finds a child node relative to the parent DomNode using the predicate given.
        /// </summary>
        /// <param name="node">Node to search for child on</param>
        /// <param name="predicate">Searches based on the predicate.</param>
        /// <returns>If a child is found then it will return the child node found, otherwise this will return null.</returns>
        public static DomNode FindChildNode(this DomNode node, Func<DomNode, bool> predicate)
        {
            // Children are tested in content order, so the first match wins when several children
            // satisfy the predicate.
            foreach (DomNode child in node.Content)
            {
                if (predicate(child))
                {
                    return child;
                }
            }
            return null;
        }

        /// <summary>
        /// Finds the following child nodes relative to the parent node using the predicates given.
        /// </summary>
        /// <param name="node">The node to search for child on.</param>
        /// <param name="predicates">An array of predicate methods used to find the child nodes.</param>
        /// <returns>
        /// This will return an array of Nodes in the same order of the predicates array.
        /// If a node not is found it will contain null.
        /// </returns>
        public static DomNode[] FindChildNodes(this DomNode node, params Func<DomNode, bool>[] predicates)
        {
            // Slots stay null for predicates that no child satisfies.
            DomNode[] childNodes = new DomNode[predicates.Length];

            foreach (DomNode child in node.Content)
            {
                // Stays true only if every slot still empty matched this child, so the loop stops
                // once no slot remains empty.
                bool found = true;
                for (int i = 0; i < childNodes.Length; i++)
                {
                    // A filled slot is never replaced, so each slot keeps the first child in
                    // content order that matched it.
                    if (childNodes[i] == null)
                    {
                        if (predicates[i](child))
                        {
                            // One child can fill several slots when it satisfies more than one
                            // predicate.
                            childNodes[i] = child;
                        }
                        else
                        {
                            found = false;
                        }
                    }
                }
                // Break out of the foreach loop if we found all the child nodes to save time.
                if (found)
                {
                    break;
                }
            }

            return childNodes;
        }

        /// <summary>
        /// checks if the attribute key exisits, and if the value there matches the regular expression.
        /// </summary>
        /// <param name="attributes"></param>
        /// <param name="key"></param>
        /// <param name="regex"></param>
        /// <returns></returns>
        public static bool HasValue(this DomNodeAttributesCollection attributes, string key, Regex regex)
        {
            // A missing key gives false without running the regular expression.
            if (attributes.TryGetValue(key, out string val))
            {
                return regex.IsMatch(val);
            }
            return false;
        }

        /// <summary>
        /// Does a projection from IEnumerable to a list and then returns an array.
        /// </summary>
        /// <typeparam name="T">The type of object that action will take as input.</typeparam>
        /// <typeparam name="R">The type of object returned by the action.</typeparam>
        /// <param name="enumerable">The enumerable to iterate on.</param>
        /// <param name="func">The function to perform on the objects within enumerable.</param>
        /// <returns>returns array of type R objects.</returns>
        public static R[] Each<T, R>(this IEnumerable<T> enumerable, Func<T, R> func)
        {
            // The projection runs eagerly, once per element, in enumeration order; an empty
            // enumerable yields an empty array.
            var list = new List<R>();
            foreach (T _enum in enumerable)
            {
                list.Add(func(_enum));
            }
            return list.ToArray();
        }

        /// <summary>
        /// helper method to quickly return an alternative if the value was null.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="t"></param>
        /// <param name="altT"></param>
        /// <returns></returns>
        public static T OnNull<T>(this T t, T altT)
        {
            // For non-nullable value types the comparison is always false, so the value is
            // returned unchanged.
            if (t == null)
                return altT;
            return t;
        }

        /// <summary>
        /// helper method to quickly return an alternative if the value was null.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="t"></param>
        /// <param name="altT"></param>
        /// <returns></returns>
        public static T OnNull<T>(this T t, Func<T> altT)
        {
            // The alternative is computed only when it is needed.
            if (t == null)
                return altT();
            return t;
        }

        /// <summary>
        /// Takes the UShort from the system and converts it to the AttributeSet enumeration.
        /// </summary>
        /// <param name="input">The UShort from system resources.</param>
        /// <returns>AttributeSet enumeration.</returns>
        public static AttributeSet ToAttributeSet(this ushort input)
            => (AttributeSet)input;

        /// <summary>
        /// Takes the UShort from the system and converts it to the ClassSet enumeration.
        /// </summary>
        /// <param name="input">The UShort from system resources.</param>
        /// <returns>ClassSet enumeration.</returns>
        public static ClassSet ToClassSet(this ushort input)
            => (ClassSet)input;

        /// <summary>
        /// Takes the integer from the sytem, truncates it to a ushort and converts it to the AttributeSet enumeration.
        /// </summary>
        /// <param name="input">The int from system resources.</param>
        /// <returns>AttributeSet enumeration.</returns>
        public static AttributeSet ToAttributeSet(this int input)
            => (AttributeSet)(ushort)input;

        /// <summary>
        /// Takes the integer from the system, truncates it to a ushort and converts it to the ClassSet enumeration.
        /// </summary>
        /// <param name="input">The int from system resources.</param>
        /// <returns>ClassSet enumeration.</returns>
        public static ClassSet ToClassSet(this int input)
            => (ClassSet)(ushort)input;

        /// <summary>
        /// Gets the parent caf object of the property handler.
        /// </summary>
        /// <param name="propertyHandler">Property to find the parent of.</param>
        /// <param name="objects">The objects object that was used to open the caf.</param>
        /// <returns></returns>
        public static Object GetParentCafObject(this Garvevex.Objects.PropertyHandlers.PropertyHandler propertyHandler, Objects objects)
        {
            var parentObj = propertyHandler.GetParentObject();
            // The parent object's identifier is used to look up the matching entry in the objects
            // collection it came from.
            var parentId = parentObj.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value;
            return objects[parentId];
        }

        /// <summary>
        /// Determines if the class provided is an input block class.
        /// </summary>
        /// <param name="classSet">The class set to determine what type it is.</param>
        /// <returns>True if the class provided is an input block.</returns>
        public static bool IsInputBlockClass(this ClassSet classSet)
            => (classSet == ClassSet.InputBooleanBlock
                || classSet == ClassSet.InputEnumerationBlock
                || classSet == ClassSet.InputFloatBlock
                );

        /// <summary>
        /// Determines if the class provided is an output block class.
        /// </summary>
        /// <param name="classSet">The class set to determine what type it is.</param>
        /// <returns>True if the class provided is an output block.</returns>
        public static bool IsOutputBlockClass(this ClassSet classSet)
            => (classSet == ClassSet.OutputBooleanBlock
                || classSet == ClassSet.OutputEnumerationBlock
                || classSet == ClassSet.OutputFloatBlock
                );

        /// <summary>
        /// Determines  if the attribute set was an input port.
        /// </summary>
        /// <param name="attributeSet">Attribute set to check.</param>
        /// <returns>True of input port attribute.</returns>
        public static bool IsInputPortAttribute(this AttributeSet attributeSet)
            => (attributeSet >= (AttributeSet)7000 && attributeSet <= (AttributeSet)7999);

        /// <summary>
        /// Determines if the attribute set is a output port.
        /// </summary>
        /// <param name="attributeSet">Attribute set to check.</param>
        /// <returns>True if output port attribute.</returns>
        public static bool IsOutputPortAttribute(this AttributeSet attributeSet)
            => (attributeSet >= (AttributeSet)8000 && attributeSet <= (AttributeSet)8999);
    }
}
