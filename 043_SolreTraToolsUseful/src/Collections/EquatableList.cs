/*
 * A list of T backed by a List<T>, whose lookups (IndexOf, LastIndexOf, Contains, Remove and the
 * Move methods) use the Comparer given at construction, or ValueEquatableEqualityComparer when
 * none is given. Sorting and binary search keep List<T>'s own ordering. Value equality with other
 * lists goes through the read-only wrapper. The non-generic IList members cast to T and reuse the
 * generic ones.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// A list that compares its items with a chosen comparer and compares to other lists by value.
    /// </summary>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(UsefulICollectionDebugView<>))]
    public class EquatableList<T> : IEquatableList<T>, IShallowCopyable<EquatableList<T>>
    {
        /// <summary>
        /// The storage. When built through the three-argument constructor with copy false, it is
        /// the caller's List&lt;T&gt; itself, so changes on either side show in both.
        /// </summary>
        private List<T> Data { get; }

        public IEqualityComparer<T> Comparer { get; }

        public EquatableList(IEqualityComparer<T> comparer = null)
            : this(comparer, new List<T>(), false)
        {
        }

        public EquatableList(IEnumerable<T> values, IEqualityComparer<T> comparer = null)
            : this(comparer, values.ThrowOnNullArgument(nameof(values)).ToList(), false)
        {
        }

        /// <summary>
        /// Uses <paramref name="list"/> as the storage itself unless <paramref name="copy"/> is true,
        /// so changes made through this list are made to it.
        /// </summary>
        public EquatableList(IEqualityComparer<T> comparer, List<T> list, bool copy)
        {
            Comparer = comparer ?? ValueEquatableEqualityComparer<T>.Instance;
            list.ThrowOnNullArgument(nameof(list));
            Data = copy ? new List<T>(list) : list;
        }

        public int Count => Data.Count;

        public T this[int index] { get => Data[index]; set => Data[index] = value; }

        public void Add(T item) => Data.Add(item);

        public void AddRange(IEnumerable<T> values) => Data.AddRange(values);

        public void Insert(int index, T item) => Data.Insert(index, item);

        public void InsertRange(int index, IEnumerable<T> values) => Data.InsertRange(index, values);

        /// <summary>
        /// Removes only the first item equal under Comparer, and returns false and leaves the list
        /// unchanged when none matches.
        /// </summary>
        public bool Remove(T item)
        {
            var index = IndexOf(item);
            if (index < 0) return false;
            Data.RemoveAt(index);
            return true;
        }

        public void RemoveAt(int index) => Data.RemoveAt(index);

        public void RemoveRange(int index, int count) => Data.RemoveRange(index, count);

        public void Clear() => Data.Clear();

        public bool Contains(T item) => IndexOf(item) >= 0;

        public void CopyTo(T[] array, int arrayIndex) => Data.CopyTo(array, arrayIndex);

        public int IndexOf(T item) => IndexOf(item, 0, Count);

        /// <summary>
        /// Searches from startIndex to the end: with Count 5, IndexOf(x, 2) checks indices 2, 3 and
        /// 4.
        /// </summary>
        public int IndexOf(T item, int startIndex) => IndexOf(item, startIndex, Count - startIndex);

        /// <summary>
        /// Scans forward through count items and returns the first index equal under Comparer, or
        /// -1. A range past the end fails in the List&lt;T&gt; indexer.
        /// </summary>
        public int IndexOf(T item, int startIndex, int count)
        {
            for (var i = startIndex; i < startIndex + count; i++)
            {
                if (Comparer.Equals(Data[i], item)) return i;
            }

            return -1;
        }

        /// <summary>
        /// On an empty list this calls LastIndexOf(value, -1, 0), whose loop never runs, so it
        /// returns -1.
        /// </summary>
        public int LastIndexOf(T value) => LastIndexOf(value, Count - 1, Count);

        /// <summary>
        /// Searches from startIndex back to the start: LastIndexOf(v, 3) checks indices 3, 2, 1 and
        /// 0.
        /// </summary>
        public int LastIndexOf(T value, int startIndex) => LastIndexOf(value, startIndex, startIndex + 1);

        /// <summary>
        /// Scans backward over count items, down to index startIndex - count + 1, and returns the
        /// last match under Comparer, or -1.
        /// </summary>
        public int LastIndexOf(T value, int startIndex, int count)
        {
            for (var i = startIndex; i > startIndex - count; i--)
            {
                if (Comparer.Equals(Data[i], value)) return i;
            }

            return -1;
        }

        /// <summary>
        /// Binary search uses List&lt;T&gt;'s default comparer for T, not Comparer, and expects the
        /// list to be sorted in that order.
        /// </summary>
        public int BinarySearch(T value) => Data.BinarySearch(value);

        public int BinarySearch(T value, IComparer<T> comparer) => Data.BinarySearch(value, comparer);

        public int BinarySearch(int index, int count, T value, IComparer<T> comparer) => Data.BinarySearch(index, count, value, comparer);

        public T Find(Func<T, bool> match) => Data.Find(new Predicate<T>(match));

        /// <summary>
        /// Builds a new list of the matches, which keeps this list's Comparer.
        /// </summary>
        public IEquatableList<T> FindAll(Func<T, bool> match) => new EquatableList<T>(Data.Where(match), Comparer);

        public int FindLastIndex(Func<T, bool> match) => Data.FindLastIndex(new Predicate<T>(match));

        public int FindLastIndex(int startIndex, Func<T, bool> match) => Data.FindLastIndex(startIndex, new Predicate<T>(match));

        public int FindLastIndex(int startIndex, int count, Func<T, bool> match) => Data.FindLastIndex(startIndex, count, new Predicate<T>(match));

        /// <summary>
        /// List&lt;T&gt;.GetRange copies the range, so the result does not share storage with this
        /// list.
        /// </summary>
        public EquatableList<T> GetRange(int startIndex, int count) => new EquatableList<T>(Data.GetRange(startIndex, count), Comparer);

        IEquatableList<T> IEquatableList<T>.GetRange(int startIndex, int count) => GetRange(startIndex, count);

        public void Reverse() => Data.Reverse();

        public void Reverse(int startIndex, int count) => Data.Reverse(startIndex, count);

        public void Sort() => Data.Sort();

        public void Sort(Comparison<T> comparison) => Data.Sort(comparison);

        public void Sort(IComparer<T> comparer) => Data.Sort(comparer);

        public void Sort(int index, int count, IComparer<T> comparer) => Data.Sort(index, count, comparer);

        #region IReorderable

        public void Reorder(int index, int destinationIndex) => Data.Reorder(index, destinationIndex);

        /// <summary>
        /// Throws KeyNotFoundException&lt;T&gt; when no item equals value under Comparer; otherwise
        /// moves the first such item to index 0.
        /// </summary>
        public void MoveToFirst(T value) => MoveIndexToFirst(IndexOfExisting(value));

        public void MoveIndexToFirst(int index) => Data.Reorder(index, 0);

        public void MoveToLast(T value) => MoveIndexToLast(IndexOfExisting(value));

        public void MoveIndexToLast(int index) => Data.Reorder(index, Count - 1);

        public void Swap(int i, int j)
        {
            var item = Data[i];
            Data[i] = Data[j];
            Data[j] = item;
        }

        private int IndexOfExisting(T value)
        {
            var index = IndexOf(value);
            if (index < 0)
            {
                throw new Exceptions.KeyNotFoundException<T>(value);
            }

            return index;
        }

        #endregion

        #region Value equality

        // As the read-only wrapper compares (ReadOnlyEquatableListWrapper).
        public bool ValueEquals(IEnumerable<T> other) => AsReadOnly().ValueEquals(other);

        public bool ValueEquals(IEquatableList<T> other) => AsReadOnly().ValueEquals(other);

        public bool ValueEquals(IReadOnlyEquatableList<T> other) => AsReadOnly().ValueEquals(other);

        public int GetValueHashCode() => Data.GetValueHashCode();

        #endregion

        /// <summary>
        /// A shallow copy: the two-argument constructor copies the items into a new List&lt;T&gt;,
        /// so later adds or removes on either list don't reach the other, but reference-type items
        /// are shared.
        /// </summary>
        public EquatableList<T> Copy() => new EquatableList<T>(Data, Comparer);

        IEquatableList<T> IShallowCopyable<IEquatableList<T>>.Copy() => Copy();

        /// <summary>
        /// Creates a new wrapper around this list on each call.
        /// </summary>
        public IReadOnlyEquatableList<T> AsReadOnly() => new ReadOnlyEquatableListWrapper<T>(this);

        public IEnumerator<T> GetEnumerator() => Data.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => Data.GetEnumerator();

        #region Non-generic list

        bool ICollection<T>.IsReadOnly => false;

        bool IList.IsReadOnly => false;

        bool IList.IsFixedSize => false;

        object ICollection.SyncRoot => ((ICollection)Data).SyncRoot;

        bool ICollection.IsSynchronized => false;

        /// <summary>
        /// Assigning a value that is not a T throws InvalidCastException from the cast.
        /// </summary>
        object IList.this[int index] { get => Data[index]; set => Data[index] = (T)value; }

        /// <summary>
        /// Returns the appended item's index, which is Count - 1 after the add.
        /// </summary>
        int IList.Add(object value)
        {
            Data.Add((T)value);
            return Count - 1;
        }

        /// <summary>
        /// A value that is not a T, null included, gives false rather than an exception.
        /// </summary>
        bool IList.Contains(object value) => value is T item && Contains(item);

        int IList.IndexOf(object value) => value is T item ? IndexOf(item) : -1;

        void IList.Insert(int index, object value) => Data.Insert(index, (T)value);

        /// <summary>
        /// Values that are not a T are ignored.
        /// </summary>
        void IList.Remove(object value)
        {
            if (value is T item) Remove(item);
        }

        void ICollection.CopyTo(Array array, int index) => ((ICollection)Data).CopyTo(array, index);

        #endregion
    }
}
