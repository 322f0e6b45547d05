/*
 * Adapts the IList<T> interface onto thirteen delegates, one for each list operation, so any
 * backing store can be exposed as a list without a dedicated class. Each list operation forwards
 * straight to its delegate, and the list holds no items of its own. Equality is the exception: it
 * compares two such lists item by item through their getters.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Objects.Helpers
{
    public class CallbackList<T> : IList<T>
    {
        /// <summary>
        /// None of the delegates is checked for null here, so a missing delegate fails only when
        /// its operation is called, with a NullReferenceException.
        /// </summary>
        public CallbackList(Action<int, T> setter, Func<int, T> getter, Func<int> count, Func<bool> isReadOnly, Action<T> add, Action clear, Func<T, bool> contains,
                            Action<T[], int> copyTo, Func<IEnumerator<T>> getEnumerator, Func<T, int> indexOf, Action<int, T> insert, Func<T, bool> remove, Action<int> removeAt)
        {
            this.setter = setter;
            this.getter = getter;
            this.count = count;
            this.isReadOnly = isReadOnly;
            this.add = add;
            this.clear = clear;
            this.contains = contains;
            this.copyTo = copyTo;
            this.getEnumerator = getEnumerator;
            this.indexOf = indexOf;
            this.insert = insert;
            this.remove = remove;
            this.removeAt = removeAt;
        }

        /// <summary>
        /// Both reads and writes go through the delegates, so bounds checking is left entirely to
        /// them.
        /// </summary>
        public T this[int index] { get { return getter(index); } set { setter(index, value); } }

        /// <summary>
        /// Count calls its delegate on each read and is never cached.
        /// </summary>
        public int Count { get { return count(); } }

        public bool IsReadOnly { get { return isReadOnly(); } }

        public void Add(T item)
        {
            add(item);
        }

        public void Clear()
        {
            clear();
        }

        public bool Contains(T item)
        {
            return contains(item);
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            copyTo(array, arrayIndex);
        }

        public IEnumerator<T> GetEnumerator()
        {
            return getEnumerator();
        }

        public int IndexOf(T item)
        {
            return indexOf(item);
        }

        public void Insert(int index, T item)
        {
            insert(index, item);
        }

        public bool Remove(T item)
        {
            return remove(item);
        }

        public void RemoveAt(int index)
        {
            removeAt(index);
        }

        /// <summary>
        /// The non-generic enumerator uses the same delegate as the generic one.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return getEnumerator();
        }

        /// <summary>
        /// Two lists are equal when they have the same count and each pair of items at the same
        /// index is equal; for example, lists reading [1, 2] from different stores are equal, but
        /// [1, 2] and [2, 1] are not. Only another CallbackList&lt;T&gt; can match, so a plain
        /// List&lt;T&gt; holding the same items does not.
        /// </summary>
        public override bool Equals(object obj)
        {
            // If parameter is the same instance return true.
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            if (obj == null)
            {
                return false;
            }

            // If parameter cannot be cast to CallbackList return false.
            var c = obj as CallbackList<T>;
            if (c == null)
            {
                return false;
            }

            // Return false if they aren't the same size.
            if (Count != c.Count)
            {
                return false;
            }

            // Return false if they are not equal
            for (var i = 0; i < Count; i++)
            {
                // Each comparison step calls both getters, and the loop condition calls the count
                // delegate again on each pass.
                var current1 = this[i];
                var current2 = c[i];
                // The static object.Equals treats two null items as equal and a single null as
                // unequal.
                if (!Equals(current1, current2))
                    return false;
            }
            return true;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Each delegate below is stored once by the constructor and backs exactly one member.
        /// </summary>
        private Action<int, T> setter;

        private Func<int, T> getter;

        private Func<int> count;

        private Func<bool> isReadOnly;

        private Action<T> add;

        private Action clear;

        private Func<T, bool> contains;

        private Action<T[], int> copyTo;

        private Func<IEnumerator<T>> getEnumerator;

        private Func<T, int> indexOf;

        private Action<int, T> insert;

        private Func<T, bool> remove;

        private Action<int> removeAt;
    }
}
