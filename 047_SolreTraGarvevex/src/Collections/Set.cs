namespace SolreTra.Garvevex.Collections
{
    using System;
    using System.Collections;

    /// <summary>
    /// Represents a factor collection of unique objects
    /// </summary>
    public sealed class Set : ICollection, ICloneable
    {
        #region member data...
        /// <summary>
        /// Keys are the elements themselves, or nullKey for null; each value is the element as
        /// added, so enumeration yields null rather than the sentinel.
        /// </summary>
        private readonly Hashtable values;

        // Need this because we may need to use a null key
        // which isn't allowed in a Hashtable
        private static readonly object nullKey = new object();
        #endregion

        /// <summary>
        /// default constructor
        /// </summary>
        public Set()
            : this(null)
        {
        }

        /// <summary>
        /// Takes a an array of objects that are the elements.
        /// </summary>
        /// <param name="objects">The collection of objects</param>
        public Set(params object[] objects)
            : this((ICollection)objects)
        {
        }

        /// <summary>
        /// Takes an ICollection of objects that are the elements
        /// </summary>
        /// <param name="collection"></param>
        public Set(ICollection collection)
        {
            // A null collection yields an empty set; duplicates in the collection collapse to one
            // element.
            this.values = new Hashtable();
            if (collection != null)
            {
                foreach (object o in collection)
                {
                    this.Add(o);
                }
            }
        }

        /// <summary>
        /// Seaches for an object in the set.
        /// </summary>
        /// <param name="value">Object to look for</param>
        /// <returns>true if the object is part of the set.  false otherwise</returns>
        public bool Contains(object value)
        {
            // Hashtable rejects a null key, so null is looked up through the shared sentinel.
            object key = (value == null ? nullKey : value);
            return this.values.Contains(key);
        }

        /// <summary>
        /// Adds an object to the set.
        /// </summary>
        /// <param name="value">Object to add to the set.</param>
        public void Add(object value)
        {
            object key = (value == null ? nullKey : value);
            // Indexer assignment overwrites instead of throwing, so adding an element already
            // present is a no-op on Count.
            this.values[key] = value;
        }
        
        /// <summary>
        /// Returns a set of the union of two sets.  Does not modify either of them.
        /// </summary>
        /// <param name="s1">First set.</param>
        /// <param name="s2">Second Set.</param>
        /// <returns>Set of objects which are members of either s1 or s2.</returns>
        public static Set Union(Set s1, Set s2)
        {
            Set union;

            // Clone the first set
            if (s1 == null)
            {
                // A null first set is treated as empty, so Union(null, null) returns an empty set.
                union = new Set();
            }
            else
            {
                // Clone gives a new table, so adding to union never alters s1.
                union = s1.Clone();
            }

            // If the second hashtable is null, don't need to do anything
            if (s2 == null)
            {
                // A null second set is treated as empty; the caller's reference is not affected.
                s2 = new Set();
            }

            // Add all the elements of the second set
            foreach (object key in s2)
            {
                union.Add(key);
            }

            // Return the union
            return union;
        }

        /// <summary>
        /// Returns a set containing the intersection of two sets.  Does not modify either set.
        /// </summary>
        /// <param name="s1">First Set.</param>
        /// <param name="s2">Second Set.</param>
        /// <returns>Set containing members common to both sets.</returns>
        public static Set Intersect(Set s1, Set s2)
        {
            Set intersection;

            // Clone the first set
            intersection = s1.Clone();

            // Check all the elements of the first set.  If the second set doesn't
            // contain the element, remove it from the intersection.
            foreach (object o in s1)
            {
                if (!s2.Contains(o))
                {
                    intersection.Remove(o);
                }
            }

            return intersection;
        }

        /// <summary>
        /// Returns a set which is the set first set minus the elements of the second set.  Neither set is altered.
        /// </summary>
        /// <param name="s1">First  set.</param>
        /// <param name="s2">Second Set.</param>
        /// <returns>The set s1 - s2.</returns>
        public static Set Subtract(Set s1, Set s2)
        {
            // Null s1 or s2 throws; elements of s2 absent from s1 are ignored by Remove.
            Set difference = s1.Clone();
            foreach(object o in s2)
            {
                difference.Remove(o);
            }

            return difference;
        }

        /// <summary>
        /// Removes an object from the set.  Does not modify other sets.
        /// </summary>
        /// <param name="value">Element to remove.</param>
        public void Remove(Object value)
        {
            object key = (value == null ? nullKey : value);
            // Removing an element that is not present does nothing.
            this.values.Remove(key);
        }


        /// <summary>
        /// Removes all the objects from the set.
        /// </summary>
        public void Clear()
        {
            this.values.Clear();
        }

        /// <summary>
        /// Gets on of the members of the set.  Very usefule for 1, 1 relationship
        /// </summary>
        /// <returns>A member of the set.</returns>
        public object GetAMember()
        {
            // Rais an exception if the set is empty
            if (this.Count == 0)
            {
                // Checked first because MoveNext on an empty table would leave Current invalid.
                throw new InvalidOperationException("Can't get a member from an empty set");
            }

            // Get an enumertor, move to the first element, and return the element.
            IEnumerator enumerator = this.values.Values.GetEnumerator();
            enumerator.MoveNext();
            return enumerator.Current;
        }
        #region ICollection Members...
        //
        // We will implement the rest of the ICollection interface
        //

        /// <summary>
        /// Indictates the collection is not syncrhonized.
        /// </summary>
        bool ICollection.IsSynchronized => false;

        /// <summary>
        /// Retruns the count of the number of unique elements in the set.
        /// </summary>
        public int Count => this.values.Count;

        /// <summary>
        /// Copies the contents of teh set to an array, starting at a given index.
        /// </summary>
        /// <param name="array">Destination array.</param>
        /// <param name="index">Index to start assigning values.</param>
        public void CopyTo(Array array, int index)
        {
            // Walk the values.  Need to keep track of the index, since we may have skipped  object indexes.
            int outputIndex = index;
            // Values holds the real elements, including null, so nullKey never reaches the array.
            // Order follows the table, and too small an array throws partway after some slots are
            // written.
            foreach (object o in this.values.Values)
            {
                array.SetValue(o, outputIndex);
                outputIndex++;
            }
        }

        /// <summary>
        /// Returns an object that can be used to sycnrhonize access to the collection.
        /// </summary>
        public object SyncRoot => this.values.SyncRoot;


        /// <summary>
        /// Returns an enumerator for the set.
        /// </summary>
        /// <returns>SetEnumerator for the elements defined in the set.</returns>
        public IEnumerator GetEnumerator()
        {
            // Return an instance of our own enumerator that delegates to the Hashtable enumerator
            return new SetEnumerator(this.values.Values.GetEnumerator());
        }
        #endregion

        #region ICloneable members...
        /// <summary>
        /// Returns a clone of the set.
        /// </summary>
        /// <returns>A copy of this set.</returns>
        public Set Clone()
        {
            Set clonedSet = new Set();
            // Walks this set's own enumerator, so null elements re-enter through Add and map back
            // onto nullKey.
            foreach (object o in this)
            {
                clonedSet.Add(o);
            }

            return clonedSet;
        }


        /// <summary>
        /// Returns a clone of the set.  Delegates to the cone method.
        /// </summary>
        /// <returns>A copy of this set.</returns>
        object ICloneable.Clone()
        {
            return this.Clone();
        }

        #endregion
    }

    #region SetEnumerator class
    //
    // This class defines an enumerator for a Set.  Its use is mostly as a hiding the ditials of 
    // working with the internals of the Set.
    //

    /// <summary>
    /// Represents an enumerator for a set of objects.
    /// </summary>
    internal class SetEnumerator : IEnumerator
    {
        #region member data...
        /// <summary>
        /// All behaviour, including invalidation on modification, comes from this wrapped
        /// enumerator.
        /// </summary>
        private readonly IEnumerator collectionEnumerator;
        #endregion

        /// <summary>
        /// Takes the collection enumerator that this one delegates to.
        /// </summary>
        /// <param name="enumerator">Enumerator to delegate to.</param>
        public SetEnumerator(IEnumerator enumerator)
        {
            this.collectionEnumerator = enumerator;
        }

        #region IEnumerator Members...
        //
        // All of these members delegate to our local instance of the
        // collections Enumerator, which we implement
        //

        /// <summary>
        /// Goes to the next element in the set.
        /// </summary>
        /// <returns></returns>
        bool IEnumerator.MoveNext()
        {
            return this.collectionEnumerator.MoveNext();
        }


        /// <summary>
        /// Returns the current element in the set.
        /// </summary>
        object IEnumerator.Current => this.collectionEnumerator.Current;


        /// <summary>
        /// Resets the enumerator to the beginning.
        /// </summary>
        void IEnumerator.Reset()
        {
            this.collectionEnumerator.Reset();
        }
        #endregion
    }
    #endregion
}
