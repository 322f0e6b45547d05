/*
 * Wraps a sequence so callers receive only its enumeration: the wrapper is not the source's type
 * and cannot be cast to it, and each GetEnumerator call goes straight to the source, so a lazy
 * source runs anew every time.
 */
using System.Collections;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    public class IEnumerableWrapper<T> : IEnumerable<T>
    {
        private readonly IEnumerable<T> _source;

        public IEnumerableWrapper(IEnumerable<T> source)
        {
            source.ThrowOnNullArgument("source");
            _source = source;
        }

        public IEnumerator<T> GetEnumerator()
        {
            return _source.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _source.GetEnumerator();
        }
    }

    /// <summary>
    /// Non-generic counterpart, with the same null check and forwarding.
    /// </summary>
    public class IEnumerableWrapper : IEnumerable
    {
        private readonly IEnumerable _source;

        public IEnumerableWrapper(IEnumerable source)
        {
            source.ThrowOnNullArgument("source");
            _source = source;
        }

        public IEnumerator GetEnumerator()
        {
            return _source.GetEnumerator();
        }
    }
}
