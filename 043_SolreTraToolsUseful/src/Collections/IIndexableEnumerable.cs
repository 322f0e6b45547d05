/*
 * Adds Count and positional access to enumeration, in an object-typed form and in a covariant
 * typed form whose indexer hides the object one.
 */
using System.Collections;
using System.Collections.Generic;

namespace SolreTra.Tools.Useful.Collections {
    public interface IIndexableEnumerable : IEnumerable {
        int Count { get; }
        object this[int index] { get; }
    }

    public interface IIndexableEnumerable<out T> : IIndexableEnumerable, IEnumerable<T> {
        new T this[int index] { get; }
    }
}
