/*
 * A mutable set whose equality is judged by contents: every element operation goes to a private
 * HashSet built with one comparer chosen at construction, and the ISet<T> and ICollection<T>
 * members route to the public methods of the same meaning. ValueEquals compares against other sets
 * or plain sequences by count and membership, and GetValueHashCode gives a hash that ignores
 * element order, so sets holding the same elements agree on both. Copy hands out a separate set,
 * AsReadOnly a wrapper around this one.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Count is always the number of distinct elements under Comparer, since the backing HashSet
    /// drops anything the comparer calls equal to an element already held.
    /// </summary>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(UsefulICollectionDebugView<>))]
    public class EquatableSet<T> : IEquatableSet<T>, ISet<T>, IValueEquatable<IEquatableSet<T>>, IValueHashable, IValueEquatable<IEnumerable<T>>, IValueEquatable<IReadOnlyEquatableSet<T>>, IAsReadOnly<IReadOnlyEquatableSet<T>>, IShallowCopyable<IEquatableSet<T>>, IShallowCopyable<EquatableSet<T>>
    {
        public int Count
        {
            get { return Data.Count; }
        }

        /// <summary>
        /// Fixed after construction; the backing HashSet, IsSubsetOf's temporary set, the seen set
        /// in ValueEquals, GetValueHashCode and Copy all use it, so they agree on what counts as
        /// equal.
        /// </summary>
        public IEqualityComparer<T> Comparer { get; }

        private HashSet<T> Data { get; }

        public EquatableSet(IEqualityComparer<T> comparer = null)
        {
            // With no comparer given, ValueEquatableEqualityComparer<T>.Instance is used, so
            // default equality is whatever that comparer defines rather than
            // EqualityComparer<T>.Default.
            Comparer = comparer ?? ValueEquatableEqualityComparer<T>.Instance;
            Data = new HashSet<T>(Comparer);
        }

        public EquatableSet(IEnumerable<T> elements, IEqualityComparer<T> comparer = null)
        {
            Comparer = comparer ?? ValueEquatableEqualityComparer<T>.Instance;
            // Duplicates in elements collapse: {1,1,2} gives Count 2. The sequence passes through
            // ThrowOnNullArgument under the name elements before the HashSet reads it.
            Data = new HashSet<T>(elements.ThrowOnNullArgument("elements"), Comparer);
        }

        #region IN;

        /// <summary>
        /// Returns false and leaves the set unchanged when an equal element is already present.
        /// </summary>
        public bool Add(T item)
        {
            return Data.Add(item);
        }

        public bool Remove(T item)
        {
            return Data.Remove(item);
        }

        public void Clear()
        {
            Data.Clear();
        }

        public bool Contains(T item)
        {
            return Data.Contains(item);
        }

        public void Difference(IEnumerable<T> items)
        {
            Data.ExceptWith(items);
        }

        public void Intersect(IEnumerable<T> items)
        {
            Data.IntersectWith(items);
        }

        public void Union(IEnumerable<T> items)
        {
            Data.UnionWith(items);
        }

        public void SymmetricDifference(IEnumerable<T> items)
        {
            Data.SymmetricExceptWith(items);
        }

        public bool Overlaps(IEnumerable<T> items)
        {
            return Data.Overlaps(items);
        }

        public bool IsSubsetOf(IEnumerable<T> items)
        {
            // Copies items into a set using this set's comparer, so membership is judged the way
            // this set judges it and repeats in items are ignored; an empty set returns true,
            // since the loop never runs.
            var Set = new HashSet<T>(items, Comparer);

            //now we need to be sure that Set contains all of our elements
            foreach (var item in Data)
            {
                if (!Set.Contains(item))
                    return false;
            }
            return true;
        }

        public bool IsProperSubsetOf(IEnumerable<T> items)
        {
            return Data.IsProperSubsetOf(items);
        }

        /// <summary>
        /// Checks each item of the sequence against Data, so an empty sequence returns true and a
        /// repeated item is simply checked again.
        /// </summary>
        public bool IsSupersetOf(IEnumerable<T> items)
        {
            //need to be sure it contains all values
            foreach (var item in items)
            {
                if (!Data.Contains(item))
                    return false;
            }
            return true;
        }

        public bool IsProperSupersetOf(IEnumerable<T> items)
        {
            return Data.IsProperSupersetOf(items);
        }

        #endregion;


        #region Compat fuckin bullshit;

        bool ICollection<T>.IsReadOnly => false;

        /// <summary>
        /// The explicit interface members below forward to the public methods with the set-theory
        /// names, so both spellings share one behaviour.
        /// </summary>
        bool ISet<T>.Add(T item)
        {
            return Add(item);
        }

        void ISet<T>.ExceptWith(IEnumerable<T> other)
        {
            Difference(other);
        }

        void ISet<T>.IntersectWith(IEnumerable<T> other)
        {
            Intersect(other);
        }

        bool ISet<T>.IsProperSubsetOf(IEnumerable<T> other)
        {
            return IsProperSubsetOf(other);
        }

        bool ISet<T>.IsProperSupersetOf(IEnumerable<T> other)
        {
            return IsProperSupersetOf(other);
        }

        bool ISet<T>.IsSubsetOf(IEnumerable<T> other)
        {
            return IsSubsetOf(other);
        }

        bool ISet<T>.IsSupersetOf(IEnumerable<T> other)
        {
            return IsSupersetOf(other);
        }

        bool ISet<T>.Overlaps(IEnumerable<T> other)
        {
            return Overlaps(other);
        }

        bool ISet<T>.SetEquals(IEnumerable<T> other)
        {
            // SetEquals has no public counterpart and goes to the HashSet directly.
            return Data.SetEquals(other);
        }

        void ISet<T>.SymmetricExceptWith(IEnumerable<T> other)
        {
            SymmetricDifference(other);
        }

        void ISet<T>.UnionWith(IEnumerable<T> other)
        {
            Union(other);
        }

        void ICollection<T>.CopyTo(T[] array, int arrayIndex)
        {
            Data.CopyTo(array, arrayIndex);
        }

        void ICollection<T>.Add(T item)
        {
            // ICollection<T>.Add returns void, so the duplicate flag from Add is dropped here.
            Add(item);
        }

        #endregion

        public IEnumerator<T> GetEnumerator()
        {
            return Data.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public bool ValueEquals(IEquatableSet<T> other)
        {
            // Equal counts plus containment both ways; the second loop uses the other set's own
            // Contains, which can judge equality differently from Comparer.
            if (Count != other.Count) return false;
            foreach (var item in other)
            {
                if (!Contains(item)) return false;
            }
            foreach (var item in this)
            {
                if (!other.Contains(item)) return false;
            }

            return true;
        }

        public bool ValueEquals(IEnumerable<T> other)
        {
            // Counts the items of a plain sequence, so duplicates in other count twice: {1,2}
            // against [1,1] fails on the repeated item even though every item is contained.
            var cnt = 0;
            // seen rejects an item appearing a second time, and the running count stops early once
            // it passes Count; the final check catches a shorter sequence. With set {1,2,3}, [1,2]
            // gets through the loop with cnt 2, then fails because 2 != 3.
            var seen = new HashSet<T>(Comparer);
            foreach (var item in other)
            {
                if (!Contains(item) || !seen.Add(item))
                    return false;
                if (++cnt > Count)
                    return false;
            }

            if (cnt != Count) return false;
            return true;
        }

        public bool ValueEquals(IReadOnlyEquatableSet<T> other)
        {
            // Same rule as the IEquatableSet overload: equal counts and containment in both
            // directions.
            if (Count != other.Count)
                return false;

            foreach (var item in other)
            {
                if(!Contains(item)) return false;
            }
            foreach (var item in this)
            {
                if(!other.Contains(item)) return false;
            }

            return true;
        }

        public int GetValueHashCode()
        {
            // Count is folded in first: with Count 2, hash becomes hash + 2*hash, three times the
            // seed, wrapping on overflow under the default unchecked context.
            var hash = -301143667;
            hash += hash * Count;
            foreach (var item in this)
            {
                // XOR does not depend on order, so two sets with the same elements hash alike even
                // though HashSet enumeration order is not defined.
                hash ^= Comparer.GetHashCode(item);
            }

            return hash;
        }

        public IReadOnlyEquatableSet<T> AsReadOnly()
        {
            // Passes this instance itself to the wrapper, not a copy.
            return new ReadOnlyEquatableSetWrapper<T>(this);
        }

        IEquatableSet<T> IShallowCopyable<IEquatableSet<T>>.Copy()
        {
            // A new backing HashSet with the same comparer: later Add or Remove on either set
            // leaves the other unchanged, while reference-type elements are the same instances in
            // both.
            return new EquatableSet<T>(this, Comparer);
        }

        public EquatableSet<T> Copy()
        {
            return new EquatableSet<T>(this, Comparer);
        }

        /// <summary>
        /// Adds one by one through Add, skipping elements already present; the per-item result is
        /// not reported.
        /// </summary>
        public void AddRange(IEnumerable<T> items)
        {
            foreach (var item in items)
            {
                Add(item);
            }
        }
    }
}
