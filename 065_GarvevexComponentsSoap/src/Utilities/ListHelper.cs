using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Garvevex.Components.Soap.Components;

namespace Garvevex.Components.Soap.Utilities
{
    /// <summary>
    /// Represents a helper to handle collections.
    /// </summary>
    public static class ListHelper
    {
        /// <summary>
        /// Gets an attributes collection.
        /// </summary>
        /// <param name="attributes">The attributes to add.</param>
        /// <returns>An attributes collection.</returns>
        public static List<XAttribute> GetAttributes(IEnumerable<XAttribute>? attributes)
        {
            // Null entries are dropped and a null source yields an empty list, so callers can
            // enumerate the result without null checks.
            return attributes?.Where(attribute => attribute is not null).ToList()
                ?? new List<XAttribute>();
        }

        /// <summary>
        /// Gets an elements collection.
        /// </summary>
        /// <param name="elements">The elements to add.</param>
        /// <returns>An elements collection.</returns>
        public static List<XElement> GetElements(IEnumerable<XElement>? elements)
        {
            return elements?.Where(element => element is not null).ToList()
                ?? new List<XElement>();
        }

        /// <summary>
        /// Gets a namespaces collection.
        /// </summary>
        /// <param name="namespaces">The namespaces to add.</param>
        /// <returns>A namespaces collection.</returns>
        public static List<SoapNamespace> GetNamespaces(IEnumerable<SoapNamespace>? namespaces)
        {
            // When several namespaces share a prefix, only the first is kept, so the generated
            // xmlns attributes never repeat.
            return namespaces?
                .Where(ns => ns is not null)
                .DistinctBy(ns => ns.Prefix)
                .ToList()
                ?? new List<SoapNamespace>();
        }

        /// <summary>
        /// Gets a request headers collection.
        /// </summary>
        /// <param name="requestHeaders">The request headers to add.</param>
        /// <returns>A request headers collection.</returns>
        public static List<RequestHeader> GetRequestHeaders(IEnumerable<RequestHeader>? requestHeaders)
        {
            // Headers are de-duplicated by name keeping the first, so a later header with the same
            // name is dropped rather than merged.
            return requestHeaders?.Where(requestHeader => requestHeader is not null).DistinctBy(requestHeader => requestHeader.Name).ToList()
                ?? new List<RequestHeader>();
        }

        /// <summary>
        /// Returns distinct items from a collection defined by the method passed.
        /// </summary>
        /// <typeparam name="T">The collection item type.</typeparam>
        /// <typeparam name="TKey">The distinct item type.</typeparam>
        /// <param name="items">The items collection.</param>
        /// <param name="property">The method defining the distict items.</param>
        /// <returns>A distinct collection.</returns>
        public static IEnumerable<T> DistinctBy<T, TKey>(this IEnumerable<T> items, System.Func<T, TKey> property)
            => items.GroupBy(property).Select(x => x.First());
    }
}
