/*
 * Gives sequences a Count and an integer indexer alongside enumeration. An abstract base leaves
 * Count, the indexer and GetEnumerator to subclasses; three subclasses supply them from an
 * IList<T>, from caller callbacks over any container, or by buffering a plain IEnumerable<T> into
 * an array on first indexed access. A static class mirrors common LINQ operators for indexable
 * sources: each runs the Enumerable operator and turns the result back into an indexable sequence
 * with ToIndexable.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Subclasses supply the three abstract members; the base only bridges the non-generic
    /// enumerator and indexer to them.
    /// </summary>
    public abstract class IndexableEnumerable<T> : IIndexableEnumerable<T>
    {
        public abstract int Count { get; }
        public abstract T this[int index] { get; }

        public abstract IEnumerator<T> GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// The non-generic indexer reads through the typed one, so value-type elements are boxed.
        /// </summary>
        object IIndexableEnumerable.this[int index] => this[index];
    }

    /// <summary>
    /// Every operator here hands a lazy LINQ query to ToIndexable, so when the query itself runs
    /// depends on what ToIndexable builds.
    /// </summary>
    public static class IndexableEnumerable
    {
        public static IIndexableEnumerable<T> Empty<T>() => Enumerable.Empty<T>().ToIndexable();
        /// <summary>
        /// Range(3, 2) yields 3 and 4; a negative count throws from Enumerable.Range.
        /// </summary>
        public static IIndexableEnumerable<int> Range(int start, int count) => Enumerable.Range(start, count).ToIndexable();


        public static IIndexableEnumerable<TSource> Append<TSource>(this IIndexableEnumerable<TSource> source, TSource element) 
        {
            source.ThrowOnNullArgument(nameof(source));
            // Keeping the yield in a local function makes the null check run when Append is
            // called; with yield in Append itself, the check would wait until the first MoveNext.
            return AppendIterator().ToIndexable();

            IEnumerable<TSource> AppendIterator()
            {
                foreach (var e in source)
                    yield return e;

                // The element comes after all source items: [1,2] appended with 3 gives 1,2,3.
                yield return element;
            }
        }
        /// <summary>
        /// Cast throws InvalidCastException during enumeration for an element that is not a
        /// TResult, whereas OfType below skips such elements.
        /// </summary>
        public static IIndexableEnumerable<TResult> Cast<TResult>(this IIndexableEnumerable source) => Enumerable.Cast<TResult>(source).ToIndexable();
        public static IIndexableEnumerable<TSource> Concat<TSource>(this IIndexableEnumerable<TSource> first, IEnumerable<TSource> second) => Enumerable.Concat(first, second).ToIndexable();
        public static IIndexableEnumerable<TSource> DefaultIfEmpty<TSource>(this IIndexableEnumerable<TSource> source) => Enumerable.DefaultIfEmpty(source).ToIndexable();
        public static IIndexableEnumerable<TSource> DefaultIfEmpty<TSource>(this IIndexableEnumerable<TSource> source, TSource defaultValue) => Enumerable.DefaultIfEmpty(source, defaultValue).ToIndexable();
        /// <summary>
        /// Overloads without a comparer use the default equality comparer, as Enumerable does.
        /// </summary>
        public static IIndexableEnumerable<TSource> Distinct<TSource>(this IIndexableEnumerable<TSource> source) => Enumerable.Distinct(source).ToIndexable();
        public static IIndexableEnumerable<TSource> Distinct<TSource>(this IIndexableEnumerable<TSource> source, IEqualityComparer<TSource> comparer) => Enumerable.Distinct(source, comparer).ToIndexable();
        public static IIndexableEnumerable<TSource> Except<TSource>(this IIndexableEnumerable<TSource> first, IEnumerable<TSource> second) => Enumerable.Except(first, second).ToIndexable();
        public static IIndexableEnumerable<TSource> Except<TSource>(this IIndexableEnumerable<TSource> first, IEnumerable<TSource> second, IEqualityComparer<TSource> comparer) => Enumerable.Except(first, second, comparer).ToIndexable();
        public static IIndexableEnumerable<TSource> Intersect<TSource>(this IIndexableEnumerable<TSource> first, IEnumerable<TSource> second, IEqualityComparer<TSource> comparer) => Enumerable.Intersect(first, second, comparer).ToIndexable();
        public static IIndexableEnumerable<TSource> Intersect<TSource>(this IIndexableEnumerable<TSource> first, IEnumerable<TSource> second) => Enumerable.Intersect(first, second).ToIndexable();
        public static IIndexableEnumerable<TResult> Join<TOuter, TInner, TKey, TResult>(this IIndexableEnumerable<TOuter> outer, IEnumerable<TInner> inner, Func<TOuter, TKey> outerKeySelector, Func<TInner, TKey> innerKeySelector, Func<TOuter, TInner, TResult> resultSelector) => Enumerable.Join(outer, inner, outerKeySelector, innerKeySelector, resultSelector).ToIndexable();
        public static IIndexableEnumerable<TResult> Join<TOuter, TInner, TKey, TResult>(this IIndexableEnumerable<TOuter> outer, IEnumerable<TInner> inner, Func<TOuter, TKey> outerKeySelector, Func<TInner, TKey> innerKeySelector, Func<TOuter, TInner, TResult> resultSelector, IEqualityComparer<TKey> comparer) => Enumerable.Join(outer, inner, outerKeySelector, innerKeySelector, resultSelector, comparer).ToIndexable();
        public static IIndexableEnumerable<TResult> OfType<TResult>(this IIndexableEnumerable source) => Enumerable.OfType<TResult>(source).ToIndexable();

        public static IIndexableEnumerable<TSource> Prepend<TSource>(this IIndexableEnumerable<TSource> source, TSource element)
        {
            source.ThrowOnNullArgument(nameof(source));
            // The null check runs eagerly for the same reason as in Append.
            return PrependIterator().ToIndexable();

            IEnumerable<TSource> PrependIterator()
            {
                // The element comes first: [1,2] prepended with 0 gives 0,1,2.
                yield return element;

                foreach (var e in source)
                    yield return e;
            }
        }
        /// <summary>
        /// Not an extension method; a negative count throws from Enumerable.Repeat.
        /// </summary>
        public static IIndexableEnumerable<TResult> Repeat<TResult>(TResult element, int count) => Enumerable.Repeat(element, count).ToIndexable();
        /// <summary>
        /// Enumerable.Reverse buffers the whole source before yielding its first element.
        /// </summary>
        public static IIndexableEnumerable<TSource> Reverse<TSource>(this IIndexableEnumerable<TSource> source) => Enumerable.Reverse(source).ToIndexable();
        public static IIndexableEnumerable<TResult> Select<TSource, TResult>(this IIndexableEnumerable<TSource> source, Func<TSource, TResult> selector) => Enumerable.Select(source, selector).ToIndexable();
        /// <summary>
        /// The int passed to the selector is the element's zero-based position in the source.
        /// </summary>
        public static IIndexableEnumerable<TResult> Select<TSource, TResult>(this IIndexableEnumerable<TSource> source, Func<TSource, int, TResult> selector) => Enumerable.Select(source, selector).ToIndexable();
        public static IIndexableEnumerable<TResult> SelectMany<TSource, TResult>(this IIndexableEnumerable<TSource> source, Func<TSource, IEnumerable<TResult>> selector) => Enumerable.SelectMany(source, selector).ToIndexable();
        public static IIndexableEnumerable<TResult> SelectMany<TSource, TResult>(this IIndexableEnumerable<TSource> source, Func<TSource, int, IEnumerable<TResult>> selector) => Enumerable.SelectMany(source, selector).ToIndexable();
        public static IIndexableEnumerable<TResult> SelectMany<TSource, TCollection, TResult>(this IIndexableEnumerable<TSource> source, Func<TSource, IEnumerable<TCollection>> collectionSelector, Func<TSource, TCollection, TResult> resultSelector) => Enumerable.SelectMany(source, collectionSelector, resultSelector).ToIndexable();
        public static IIndexableEnumerable<TResult> SelectMany<TSource, TCollection, TResult>(this IIndexableEnumerable<TSource> source, Func<TSource, int, IEnumerable<TCollection>> collectionSelector, Func<TSource, TCollection, TResult> resultSelector) => Enumerable.SelectMany(source, collectionSelector, resultSelector).ToIndexable();
        /// <summary>
        /// A count beyond the length gives an empty result, and a negative count skips nothing.
        /// </summary>
        public static IIndexableEnumerable<TSource> Skip<TSource>(this IIndexableEnumerable<TSource> source, int count) => Enumerable.Skip(source, count).ToIndexable();
        public static IIndexableEnumerable<TSource> SkipWhile<TSource>(this IIndexableEnumerable<TSource> source, Func<TSource, bool> predicate) => Enumerable.SkipWhile(source, predicate).ToIndexable();
        public static IIndexableEnumerable<TSource> SkipWhile<TSource>(this IIndexableEnumerable<TSource> source, Func<TSource, int, bool> predicate) => Enumerable.SkipWhile(source, predicate).ToIndexable();
        public static IIndexableEnumerable<TSource> Take<TSource>(this IIndexableEnumerable<TSource> source, int count) => Enumerable.Take(source, count).ToIndexable();
        public static IIndexableEnumerable<TSource> TakeWhile<TSource>(this IIndexableEnumerable<TSource> source, Func<TSource, bool> predicate) => Enumerable.TakeWhile(source, predicate).ToIndexable();
        public static IIndexableEnumerable<TSource> TakeWhile<TSource>(this IIndexableEnumerable<TSource> source, Func<TSource, int, bool> predicate) => Enumerable.TakeWhile(source, predicate).ToIndexable();
        public static IIndexableEnumerable<TSource> Union<TSource>(this IIndexableEnumerable<TSource> first, IEnumerable<TSource> second) => Enumerable.Union(first, second).ToIndexable();
        public static IIndexableEnumerable<TSource> Union<TSource>(this IIndexableEnumerable<TSource> first, IEnumerable<TSource> second, IEqualityComparer<TSource> comparer) => Enumerable.Union(first, second, comparer).ToIndexable();
        public static IIndexableEnumerable<TSource> Where<TSource>(this IIndexableEnumerable<TSource> source, Func<TSource, int, bool> predicate) => Enumerable.Where(source, predicate).ToIndexable();
        public static IIndexableEnumerable<TSource> Where<TSource>(this IIndexableEnumerable<TSource> source, Func<TSource, bool> predicate) => Enumerable.Where(source, predicate).ToIndexable();
        /// <summary>
        /// Stops at the end of the shorter sequence: three items zipped with two give two results.
        /// </summary>
        public static IIndexableEnumerable<TResult> Zip<TFirst, TSecond, TResult>(this IIndexableEnumerable<TFirst> first, IEnumerable<TSecond> second, Func<TFirst, TSecond, TResult> resultSelector) => Enumerable.Zip(first, second, resultSelector).ToIndexable();

    }


    /// <summary>
    /// A live view: Count and the indexer read the list on every call, so later changes to the list
    /// show through, and an out-of-range index fails the way the list does.
    /// </summary>
    public class IndexableEnumerableWrapperForIList<T> : IndexableEnumerable<T>
    {
        private IList<T> Source { get; }

        public override int Count => Source.Count;

        public override T this[int index] => Source[index];

        public IndexableEnumerableWrapperForIList(IList<T> list)
        {
            list.ThrowOnNullArgument(nameof(list));
            this.Source = list;
        }

        public override IEnumerator<T> GetEnumerator()
        {
            return Source.GetEnumerator();
        }
    }

    /// <summary>
    /// Count and the indexer come from caller callbacks, while enumeration uses the container's own
    /// enumerator, so the indexer must follow enumeration order for index i to match the i-th item;
    /// for a List&lt;int&gt;, (c, i) =&gt; c[i] and c =&gt; c.Count fit.
    /// </summary>
    public class IndexableEnumerableWrapper<TContainer, TElement> : IndexableEnumerable<TElement> where TContainer : IEnumerable<TElement>
    {
        private TContainer Container { get; }
        private Func<TContainer, int, TElement> IndexerCallback { get; }
        private Func<TContainer, int> CountCallback { get; }

        public override int Count => CountCallback(Container);

        public override TElement this[int index] => IndexerCallback(Container, index);

        public IndexableEnumerableWrapper(TContainer container, Func<TContainer, int, TElement> indexer, Func<TContainer, int> count)
        {
            // The container is checked with ThrowOnNull and an ArgumentNullException factory, the
            // callbacks with ThrowOnNullArgument.
            container.ThrowOnNull(() => new ArgumentNullException(nameof(container)));
            Container = container;
            IndexerCallback = indexer.ThrowOnNullArgument(nameof(indexer));
            CountCallback = count.ThrowOnNullArgument(nameof(count));
        }

        public override IEnumerator<TElement> GetEnumerator()
        {
            return Container.GetEnumerator();
        }
    }



    /// <summary>
    /// Buffers lazily: the first Count or indexer call copies the source into an array, and from
    /// then on every read, enumeration included, uses that fixed snapshot; a foreach before that
    /// point runs the source afresh.
    /// </summary>
    public class IndexableEnumerableWrapperForIEnumerable<T> : IndexableEnumerable<T>
    {
        public IndexableEnumerableWrapperForIEnumerable(IEnumerable<T> source)
        {
            sourceEnumerable = source.ThrowOnNullArgument(nameof(source));
        }

        /// <summary>
        /// The flag keeps the copy to one run, and dropping sourceEnumerable releases the source
        /// once the array holds its items.
        /// </summary>
        private void EnumerateEnumerable()
        {
            if (!enumerated)
            {
                enumerated = true;
                sourceArray = sourceEnumerable.ToArray();
                sourceEnumerable = null;
            }
        }

        /// <summary>
        /// enumerated tells which of the two fields below holds the data: sourceEnumerable before
        /// buffering, sourceArray after.
        /// </summary>
        bool enumerated = false;
        IEnumerable<T> sourceEnumerable;
        T[] sourceArray;

        public override T this[int index]
        {
            get
            {
                EnumerateEnumerable();
                // Indexes outside 0..Length-1 throw IndexOutOfRangeException from the array.
                return sourceArray[index];
            }
        }

        public override int Count
        {
            get
            {
                EnumerateEnumerable();
                return sourceArray.Length;
            }
        }

        public override IEnumerator<T> GetEnumerator()
        {
            // Before buffering, enumeration goes to the source itself without filling the array,
            // so Count after a foreach still runs the source once more; example: a Where over a
            // list is evaluated by the foreach and again by Count.
            return (enumerated ? (IEnumerable<T>)sourceArray : sourceEnumerable).GetEnumerator();
        }
    }
}
