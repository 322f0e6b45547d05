namespace SolreTra.Tools.Useful.DataStructures
{
    using SolreTra.Tools.Useful.Collections;
    using SolreTra.Tools.Useful.Exceptions;
    using SolreTra.Tools.Useful.Extensions.Exceptions;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;
    using System.Threading;

    /// <summary>
    /// The key value pairs for Dom node attributes (<see cref="DomName"/>, <see cref="string"/>).
    /// </summary>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(DomNodeAttributesCollectionDebugView))]
    public class DomNodeAttributesCollection : IEquatable<DomNodeAttributesCollection>, IEnumerable<KeyValuePair<DomName, string>>
    {
        #region Fields

        /// <summary>
        /// The key value pairs of the original input.
        /// </summary>
        private OneToOneOrderedDictionary<DomName, string> data;

        #endregion Fields

        #region Properties

        /// <summary>
        /// Gets a value indicating whether this instance has been initialized.
        /// </summary>
        private bool IsInitialized => !(this.data is null);

        /// <summary>
        /// Gets the one to one ordered dictionary of the attributes.
        /// </summary>
        private OneToOneOrderedDictionary<DomName, string> Data
        {
            // Storage is created lazily, so an empty collection allocates no dictionary until
            // something is written; every read path checks IsInitialized first and answers as
            // empty instead of going through this getter.
            get
            {
                if (!this.IsInitialized)
                {
                    // CompareExchange installs the new dictionary only if the field is still null,
                    // so two threads racing on first access end up sharing one instance, and the
                    // loser's allocation is discarded.
                    _ = Interlocked.CompareExchange(ref this.data, new OneToOneOrderedDictionary<DomName, string>(), null);
                }

                // Read the field again rather than the local allocation, because another thread
                // may have won the exchange.
                return this.data;
            }
        }

        /// <summary>
        /// Gets the number of attributes in this collection.
        /// </summary>
        public int Count => this.IsInitialized ? this.data.Count : 0;

        /// <summary>
        /// Gets an <see cref="IIndexableEnumerable{T}"/> of the attribute key value pairs of this collection.
        /// </summary>
        public IIndexableEnumerable<KeyValuePair<DomName, string>> Items => this.IsInitialized ? this.data.Items : IndexableEnumerable.Empty<KeyValuePair<DomName, string>>();

        /// <summary>
        /// Gets the keys.
        /// </summary>
        public DomNodeAttributesKeyCollection Keys { get; }

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DomNodeAttributesCollection"/> class.
        /// </summary>
        public DomNodeAttributesCollection()
        {
            // Keys is a live view over this instance, not a copy, so reordering or removing
            // through it changes this collection.
            this.Keys = new DomNodeAttributesKeyCollection(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DomNodeAttributesCollection"/> class.
        /// </summary>
        /// <param name="values">The <see cref="IEnumerable{T}"/> source of values used to initialize the attributes.</param>
        public DomNodeAttributesCollection(IEnumerable<KeyValuePair<DomName, string>> values)
        {
            // An empty source leaves the dictionary unallocated, keeping the same lazy state as
            // the parameterless constructor; a null source throws from Any.
            if (values.Any())
            {
                this.data = new OneToOneOrderedDictionary<DomName, string>(values);
            }

            this.Keys = new DomNodeAttributesKeyCollection(this);
        }

        #endregion Constructors

        #region Indexers

        /// <summary>
        /// Gets or sets the <see cref="string"/> non-namespaced attribute value for the specified key.
        /// </summary>
        /// <param name="key">The attribute key.</param>
        /// <returns>The attribute value.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="key"/> is <c>null</c></exception>
        public string this[string key]
        {
            // A string key is always turned into a non-namespaced DomName, so this indexer can
            // never reach an attribute that has a namespace.
            get => this.IsInitialized ? this.data[DomName.Get(key)] : throw new KeyNotFoundException<string>(key);
            // Setting goes through Data, so the first write also allocates the storage.
            set => this.Data[DomName.Get(key)] = value;
        }

        /// <summary>
        /// Gets or sets the <see cref="string"/> attribute value for the specified key.
        /// </summary>
        /// <param name="key">The <see cref="DomName"/> key.</param>
        /// <returns>The attribute value.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="key"/> is <c>null</c></exception>
        public string this[DomName key]
        {
            get
            {
                _ = key.ThrowOnNullArgument(nameof(key));
                // Without storage no key can exist, so this throws KeyNotFoundException just as a
                // missing key in a populated dictionary would.
                return this.IsInitialized ? this.data[key] : throw new KeyNotFoundException<DomName>(key);
            }

            set
            {
                _ = key.ThrowOnNullArgument(nameof(key));
                this.Data[key] = value;
            }
        }

        #endregion Indexers

        #region Methods

        /// <summary>
        /// Adds the specified key and value.
        /// </summary>
        /// <param name="key">The non-namespaced <see cref="string"/> key.</param>
        /// <param name="value">The <see cref="string"/> value.</param>
        /// <exception cref="ArgumentNullException"><paramref name="key"/> is <c>null</c>.</exception>
        /// <exception cref="ArgumentException">An element with the same key already exists in the <see cref="DomNodeAttributesCollection"/>.</exception>
        public void Add(string key, string value) => this.Data.Add(DomName.Get(key), value);

        /// <summary>
        /// Adds the specified key and value.
        /// </summary>
        /// <param name="key">The <see cref="DomName"/> key.</param>
        /// <param name="value">The <see cref="string"/> value.</param>
        public void Add(DomName key, string value)
        {
            _ = key.ThrowOnNullArgument(nameof(key));
            this.Data.Add(key, value);
        }

        /// <summary>
        /// Adds the key value pairs <see cref="string"/> <see cref="string"/> that were converted to <see cref="DomName"/> <see cref="string"/> from <paramref name="enumerable"/>.
        /// </summary>
        /// <param name="enumerable">The <see cref="IEnumerable{T}"/> source of <see cref="string"/>=<see cref="string"/> collection.</param>
        public void AddRange(IEnumerable<KeyValuePair<string, string>> enumerable)
        {
            // The query is lazy; ToList runs every DomName.Get conversion before anything is
            // added, so a key that fails to convert throws before the dictionary is touched.
            IEnumerable<KeyValuePair<DomName, string>> nameValuePairs = from kvp in enumerable
                                                                        let key = DomName.Get(kvp.Key)
                                                                        select new KeyValuePair<DomName, string>(key, kvp.Value);

            this.Data.AddRange(nameValuePairs.ToList());
        }

        /// <summary>
        /// Adds the specified enumerable.
        /// </summary>
        /// <param name="enumerable">The <see cref="IEnumerable{T}"/> source of attribute collection.</param>
        public void AddRange(IEnumerable<KeyValuePair<DomName, string>> enumerable)
        {
            // Null names are rejected up front so a bad entry fails as an ArgumentException naming
            // the parameter; enumerable is traversed twice, here and in AddRange.
            if (enumerable.Any(kvp => kvp.Key is null))
            {
                throw new ArgumentException($"Parameter {nameof(enumerable)} contains an entry with invalid attribute name.", nameof(enumerable));
            }

            this.Data.AddRange(enumerable);
        }

        /// <summary>
        /// Removes all keys and values from the collection.
        /// </summary>
        public void Clear()
        {
            // With no storage there is nothing to clear, and going through Data would allocate an
            // empty dictionary only to clear it.
            if (!this.IsInitialized)
            {
                return;
            }

            this.Data.Clear();
        }

        /// <summary>
        /// Inserts an element into the collection at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which <paramref name="key"/> and <paramref name="value"/> should be inserted.</param>
        /// <param name="key">The <see cref="string"/> key to be inserted.</param>
        /// <param name="value">The <see cref="string"/> value to be inserted.</param>
        public void Insert(int index, string key, string value) => this.Data.Insert(index, DomName.Get(key), value);

        /// <summary>
        /// Inserts an element into the collection at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which <paramref name="key"/> and <paramref name="value"/> should be inserted.</param>
        /// <param name="key">The <see cref="DomName"/> key to be inserted.</param>
        /// <param name="value">The <see cref="string"/> value to be inserted.</param>
        public void Insert(int index, DomName key, string value)
        {
            _ = key.ThrowOnNullArgument(nameof(key));
            this.Data.Insert(index, key, value);
        }

        /// <summary>
        /// Determines whether the <see cref="DomNodeAttributesCollection"/> contains a specific value.
        /// </summary>
        /// <param name="key">The attribute key.</param>
        /// <param name="value">The attribute value.</param>
        /// <returns><see langword="true"/> if the <see cref="DomNodeAttributesCollection"/> contains an element with the specified value; otherwise, <see langword="false"/>.</returns>
        public bool Contains(string key, string value) => this.IsInitialized ? this.data.Contains(DomName.Get(key), value) : false;

        /// <summary>
        /// Determines whether the <see cref="DomNodeAttributesCollection"/> contains a specific value.
        /// </summary>
        /// <param name="key">The attribute key.</param>
        /// <param name="value">The attribute value.</param>
        /// <returns><see langword="true"/> if the <see cref="DomNodeAttributesCollection"/> contains an element with the specified value; otherwise, <see langword="false"/>.</returns>
        public bool Contains(DomName key, string value)
        {
            _ = key.ThrowOnNullArgument(nameof(key));
            return this.IsInitialized ? this.data.Contains(key, value) : false;
        }

        /// <summary>
        /// Retrieves a subset collection of attributes by the specified comparison <paramref name="keyOrder"/>, containing those of the <paramref name="keys"/> that exist in the original.
        /// </summary>
        /// <param name="keyOrder">The subset key order.</param>
        /// <param name="keys">The array of attribute names to retrieve from the original.</param>
        /// <returns>A subset collection by the specified comparison <paramref name="keyOrder"/>, containing the found <paramref name="keys"/>.</returns>
        public DomNodeAttributesCollection Subset(SubsetKeyOrder keyOrder, params string[] keys)
        {
            // A null keys array throws even when the collection is empty, so argument checks do
            // not depend on state.
            _ = keys.ThrowOnNullArgument(nameof(keys));

            if (!this.IsInitialized)
            {
                return new DomNodeAttributesCollection();
            }

            // RequestedOrder keeps the caller's order; a key requested twice is written once,
            // since the indexer overwrites rather than adds.
            if (keyOrder == SubsetKeyOrder.RequestedOrder)
            {
                var result = new DomNodeAttributesCollection();
                foreach (var key in keys)
                {
                    if (this.data.TryGetValue(DomName.Get(key), out string value))
                    {
                        // The indexer is used rather than Add, so repeated keys in the request do
                        // not throw a duplicate-key error.
                        result[key] = value;
                    }
                }

                return result;
            }
            else if (keyOrder == SubsetKeyOrder.SourceCollectionOrder)
            {
                // SourceOrder walks this collection's order and keeps only non-namespaced names
                // whose local name is in the requested set, matching what string lookups elsewhere
                // can reach.
                var result = new DomNodeAttributesCollection();
                // The set removes duplicates and gives constant-time membership; for example keys
                // "a","b","a" become the set {a, b}.
                var set = new HashSet<string>(keys);
                foreach (var key in this.data)
                {
                    // Comparing LocalName alone would also match namespaced attributes, so the
                    // namespace test keeps this consistent with the RequestedOrder branch.
                    if (key.Key.Namespace.Equals(DomNamespace.None) && set.Contains(key.Key.LocalName))
                    {
                        result.Add(key.Key, key.Value);
                    }
                }

                return result;
            }
            else
            {
                // Any SubsetKeyOrder value other than the two handled ones, such as a cast
                // integer, ends here.
                throw new ArgumentValueException<SubsetKeyOrder>(nameof(keyOrder), keyOrder, $"Parameter {nameof(keyOrder)} is an unexpected value: {keyOrder}.");
            }
        }

        /// <summary>
        /// Retrieves a subset collection of attributes by the specified comparison <paramref name="keyOrder"/>, containing those of the <paramref name="keys"/> that exist in the original.
        /// </summary>
        /// <param name="keyOrder">The subset key order.</param>
        /// <param name="keys">The array of attribute names to retrieve from the original.</param>
        /// <returns>A subset collection by the specified comparison <paramref name="keyOrder"/>, containing the found <paramref name="keys"/>.</returns>
        /// <exception cref="ArgumentException">Parameter <paramref name="keys"/> contains an invalid attribute name.</exception>
        /// <exception cref="ArgumentValueException">Parameter <paramref name="keyOrder"/> is an unexpected value.</exception>
        /// <exception cref="ArgumentNullException">Parameter <paramref name="keys"/> is <see langword="null"/>.</exception>
        public DomNodeAttributesCollection Subset(SubsetKeyOrder keyOrder, params DomName[] keys)
        {
            _ = keys.ThrowOnNullArgument(nameof(keys));

            if (!this.IsInitialized)
            {
                return new DomNodeAttributesCollection();
            }

            if (keyOrder == SubsetKeyOrder.RequestedOrder)
            {
                var result = new DomNodeAttributesCollection();
                foreach (var key in keys)
                {
                    // Null entries are checked only in this branch; in SourceOrder a null simply
                    // matches nothing in the set.
                    if (key is null)
                    {
                        throw new ArgumentException($"Parameter {nameof(keys)} contains an invalid attribute name.", nameof(keys));
                    }

                    if (this.data.TryGetValue(key, out string value))
                    {
                        result[key] = value;
                    }
                }

                return result;
            }
            else if (keyOrder == SubsetKeyOrder.SourceCollectionOrder)
            {
                var result = new DomNodeAttributesCollection();
                // DomName equality here includes the namespace, so only exact names are selected.
                var set = new HashSet<DomName>(keys);
                foreach (var key in this.data)
                {
                    if (set.Contains(key.Key))
                    {
                        result.Add(key.Key, key.Value);
                    }
                }

                return result;
            }
            else
            {
                throw new ArgumentValueException<SubsetKeyOrder>(nameof(keyOrder), keyOrder, $"Parameter {nameof(keyOrder)} is an unexpected value: {keyOrder}.");
            }
        }

        /// <summary>
        /// When this method returns, contains the value associated with the specified key, if the key is found; otherwise, <c>null</c>.
        /// </summary>
        /// <param name="key">The attribute key.</param>
        /// <param name="value">When this method returns, contains the value associated with the specified key, if the key is found; otherwise, <c>null</c>.</param>
        /// <returns><c>true</c> if the attributes contains an element with the specified key; otherwise, <c>false</c>.</returns>
        public bool TryGetValue(string key, out string value)
        {
            if (!this.IsInitialized)
            {
                value = null;
                return false;
            }

            return this.data.TryGetValue(DomName.Get(key), out value);
        }

        /// <summary>
        /// When this method returns, contains the value associated with the specified key, if the key is found; otherwise, <c>null</c>.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="value">When this method returns, contains the value associated with the specified key, if the key is found; otherwise, <c>null</c>.</param>
        /// <returns><c>true</c> if the attributes contains an element with the specified key; otherwise, <c>false</c>.</returns>
        public bool TryGetValue(DomName key, out string value)
        {
            _ = key.ThrowOnNullArgument(nameof(key));
            if (!this.IsInitialized)
            {
                value = null;
                return false;
            }

            return this.data.TryGetValue(key, out value);
        }

        #endregion Methods

        #region Equality Methods

        /// <summary>
        /// Determines whether the specified <see cref="object"/> is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="object"/> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="object"/> is equal to this instance; otherwise, <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            return obj is DomNodeAttributesCollection collection && this.Equals(collection);
        }

        /// <summary>
        /// Determines whether the specified <see cref="DomNodeAttributesCollection"/> is equal to this instance.
        /// </summary>
        /// <param name="other">The <see cref="DomNodeAttributesCollection"/> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="DomNodeAttributesCollection"/> is equal to this instance; otherwise, <c>false</c>.</returns>
        public bool Equals(DomNodeAttributesCollection other)
        {
            // Count is compared first so collections of different sizes fail without building an
            // intersection.
            if (other is null)
            {
                return false;
            }

            if (this.Count != other.Count)
            {
                return false;
            }

            // Equal counts plus an intersection as large as both counts means the key sets match;
            // order is ignored, so the same pairs in a different order are equal.
            int hits = this.Keys.Intersect(other.Keys).Count();
            if (hits != this.Count || hits != other.Count)
            {
                return false;
            }

            foreach (var key in this.Keys)
            {
                // object.Equals treats two null values as equal and compares strings by value.
                if (!object.Equals(this[key], other[key]))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Gets the hash code.
        /// </summary>
        /// <returns>The hash code for this instance.</returns>
        public override int GetHashCode()
        {
            // An uninitialized and an initialized but empty collection both return this seed,
            // keeping them consistent with Equals, which treats both as empty.
            const int hashSeed = -1960412144;
            if (!this.IsInitialized)
            {
                return hashSeed;
            }
            else
            {
                int result = hashSeed;
                foreach (var kvp in this.data)
                {
                    // XOR is order-independent, matching Equals which ignores order; a key and
                    // value with equal hashes cancel out, which only weakens the hash, not its
                    // correctness.
                    result ^= kvp.Key.GetHashCode();
                    // Ordinal hashing matches the ordinal, case-sensitive string comparison that
                    // object.Equals uses for values.
                    result ^= StringComparer.Ordinal.GetHashCode(kvp.Value);
                }

                return result;
            }
        }

        #endregion Equality Methods

        #region IEnumerable<KeyValuePair<DomName, string>> Implementation

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the collection.</returns>
        public IEnumerator<KeyValuePair<DomName, string>> GetEnumerator()
        {
            if (!this.IsInitialized)
            {
                return Enumerable.Empty<KeyValuePair<DomName, string>>().GetEnumerator();
            }

            return this.data.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>An <see cref="IEnumerator"/> object that can be used to iterate through the <see cref="DomNodeAttributesCollection"/> collection.</returns>
        IEnumerator IEnumerable.GetEnumerator() => this.GetEnumerator();

        #endregion IEnumerable<KeyValuePair<DomName, string>> Implementation

        #region DomNodeAttributesKeyCollection Class

        /// <summary>
        /// The attributes keys collection.
        /// </summary>
        [DebuggerDisplay("Count = {Count}")]
        [DebuggerTypeProxy(typeof(DomNodeAttributesKeyCollectionDebugView))]
        public class DomNodeAttributesKeyCollection : IIndexableEnumerable<DomName>, IReorderable<DomName>
        {
            /// <summary>
            /// The owning collection; all operations go back to it so the view never holds stale
            /// state.
            /// </summary>
            private DomNodeAttributesCollection Source { get; }

            /// <summary>
            /// Gets the number of <see cref="DomName"/> keys in this collection.
            /// </summary>
            public int Count => this.Source.Count;

            /// <summary>
            /// Gets the <see cref="object"/> at the specified index.
            /// </summary>
            /// <param name="index">The index.</param>
            /// <returns>The <see cref="object"/> at the specified index.</returns>
            object IIndexableEnumerable.this[int index] => this[index];

            /// <summary>
            /// Gets the <see cref="DomName"/> at the specified index.
            /// </summary>
            /// <param name="index">The index.</param>
            /// <returns>The <see cref="DomName"/> at the specified index.</returns>
            public DomName this[int index]
            {
                get
                {
                    // With no storage every index is out of range, so this throws the same
                    // exception type a populated list would.
                    if (!this.Source.IsInitialized)
                    {
                        throw new ArgumentOutOfRangeException(nameof(index), "Index was out of range. Must be non-negative and less than the size of the collection.");
                    }

                    return this.Source.Data.Keys[index];
                }
            }

            internal DomNodeAttributesKeyCollection(DomNodeAttributesCollection source)
            {
                this.Source = source;
            }

            /// <summary>
            /// Returns an enumerator that iterates through the collection.
            /// </summary>
            /// <returns>An enumerator that can be used to iterate through the collection.</returns>
            public IEnumerator<DomName> GetEnumerator()
            {
                if (!this.Source.IsInitialized)
                {
                    return Enumerable.Empty<DomName>().GetEnumerator();
                }

                return this.Source.Data.Keys.GetEnumerator();
            }

            /// <summary>
            /// Returns an enumerator that iterates through a collection.
            /// </summary>
            /// <returns>An <see cref="IEnumerator" /> object that can be used to iterate through the collection.</returns>
            IEnumerator IEnumerable.GetEnumerator() => this.GetEnumerator();

            /// <summary>
            /// Reorders an <see cref="DomName"/> at the specified index, using the new specified index.
            /// </summary>
            /// <param name="index">The zero-based index position of the key in the collection to be reordered.</param>
            /// <param name="destinationIndex">The destination zero-based position to which to reorder to.</param>
            /// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is not contained in the collection.</exception>
            /// <exception cref="ArgumentOutOfRangeException"><paramref name="destinationIndex"/> is not contained in the collection.</exception>
            public void Reorder(int index, int destinationIndex)
            {
                // Ensure.IndexInCollection against a count of zero throws for any index, so an
                // empty collection reports a range error instead of allocating storage.
                if (!this.Source.IsInitialized)
                {
                    Ensure.IndexInCollection(nameof(index), index, 0);
                }

                // Only reached uninitialized if the check above did not throw; the access through
                // Data then allocates storage.
                this.Source.Data.Keys.Reorder(index, destinationIndex);
            }

            /// <summary>
            /// Returns the zero-based index of the first occurrence of an <see cref="DomName"/> in this collection.
            /// </summary>
            /// <param name="key">The <see cref="DomName"/> key to locate the index of.</param>
            /// <returns>The index of the <paramref name="key"/> if found in the collection; otherwise returns -1.</returns>
            public int IndexOf(DomName key) => this.Source.IsInitialized ? this.Source.Data.Keys.IndexOf(key) : -1;

            /// <summary>
            /// Returns the zero-based index of the first occurrence of a non-namespaced <see cref="string"/> key in this collection.
            /// </summary>
            /// <param name="key">The <see cref="string"/> key to locate the index of.</param>
            /// <returns>The <see cref="DomName" /> index of the <paramref name="key"/> if found in the collection; otherwise returns -1.</returns>
            public int IndexOf(string key) => this.IndexOf(DomName.Get(key));

            /// <summary>
            /// Move an <see cref="DomName" /> to the start of the sequence.
            /// </summary>
            /// <param name="key">The <see cref="DomName" /> key in the collection to be placed in the first position.</param>
            /// <exception cref="KeyNotFoundException{DomName}">With key <paramref name="key"/>.</exception>
            public void MoveToFirst(DomName key)
            {
                if (!this.Source.IsInitialized)
                {
                    // With no storage the key cannot be present, so this fails as a missing key
                    // without creating storage.
                    throw new KeyNotFoundException<DomName>(key);
                }

                this.Source.Data.Keys.MoveToFirst(key);
            }

            /// <summary>
            /// Move an <see cref="DomName"/> to the start of the sequence.
            /// </summary>
            /// <param name="key">The <see cref="string"/> key in the collection to be placed in the first position.</param>
            /// <exception cref="KeyNotFoundException{string}">With key <paramref name="key"/>.</exception>
            public void MoveToFirst(string key)
            {
                if (!this.Source.IsInitialized)
                {
                    throw new KeyNotFoundException<string>(key);
                }

                this.MoveToFirst(DomName.Get(key));
            }

            /// <summary>
            /// Move an <see cref="DomName" /> to the start of the sequence.
            /// </summary>
            /// <param name="index">The zero-based index position of the key in the collection to be placed in the first position.</param>
            public void MoveIndexToFirst(int index)
            {
                if (!this.Source.IsInitialized)
                {
                    Ensure.IndexInCollection(nameof(index), index, 0);
                }

                this.Source.Data.Keys.MoveIndexToFirst(index);
            }

            /// <summary>
            /// Move an <see cref="DomName"/> to the end of the sequence.
            /// </summary>
            /// <param name="key">The key in the collection to be placed in the last position.</param>
            /// <exception cref="KeyNotFoundException{DomName}">With key <paramref name="key"/>.</exception>
            public void MoveToLast(DomName key)
            {
                if (!this.Source.IsInitialized)
                {
                    throw new KeyNotFoundException<DomName>(key);
                }

                this.Source.Data.Keys.MoveToLast(key);
            }

            /// <summary>
            /// Move an <see cref="DomName"/> to the end of the sequence.
            /// </summary>
            /// <param name="key">The key in the collection to be placed in the last position.</param>
            /// <exception cref="KeyNotFoundException{string}">With key <paramref name="key"/>.</exception>
            public void MoveToLast(string key)
            {
                if (!this.Source.IsInitialized)
                {
                    throw new KeyNotFoundException<string>(key);
                }

                this.MoveToLast(DomName.Get(key));
            }

            /// <summary>
            /// Move an <see cref="DomName"/> to the end of the sequence.
            /// </summary>
            /// <param name="index">The zero-based index position of the key in the collection to be placed in the last position.</param>
            public void MoveIndexToLast(int index)
            {
                if (!this.Source.IsInitialized)
                {
                    Ensure.IndexInCollection(nameof(index), index, 0);
                }

                this.Source.Data.Keys.MoveIndexToLast(index);
            }

            /// <summary>
            /// Reverses the order of the keys in the entire collection.
            /// </summary>
            public void Reverse()
            {
                // Reversing nothing is a no-op, so an empty collection stays unallocated.
                if (this.Source.IsInitialized)
                {
                    this.Source.Data.Keys.Reverse();
                }
            }

            /// <summary>
            /// Removes an <see cref="DomName"/> at the specified index.
            /// </summary>
            /// <param name="index">The zero-based index position of the key that should be removed.</param>
            public void RemoveAt(int index)
            {
                if (!this.Source.IsInitialized)
                {
                    Ensure.IndexInCollection(nameof(index), index, 0);
                }

                this.Source.Data.Keys.RemoveAt(index);
            }

            /// <summary>
            /// Removes the specified <see cref="DomName"/> key.
            /// </summary>
            /// <param name="key">The <see cref="DomName"/> key of the attribute to remove from the collection.</param>
            /// <exception cref="KeyNotFoundException">With the specified <paramref name="key"/> does not exist.</exception>
            /// <returns>whether the key was removed or not.</returns>
            public bool Remove(DomName key)
            {
                if (!this.Source.IsInitialized)
                {
                    // Remove throws rather than returning false when empty, unlike a lookup that
                    // finds nothing.
                    throw new KeyNotFoundException<DomName>(key);
                }

                return this.Source.Data.Keys.Remove(key);
            }

            /// <summary>
            /// Removes the specified non-namespaced <see cref="string" /> key.
            /// </summary>
            /// <param name="key">The <see cref="string" /> key of the attribute to remove from the collection.</param>
            /// <exception cref="KeyNotFoundException{string}">With the specified <paramref name="key"/> does not exist.</exception>
            /// <returns>whether the key was removed or not.</returns>
            public bool Remove(string key)
            {
                if (!this.Source.IsInitialized)
                {
                    throw new KeyNotFoundException<string>(key);
                }

                return this.Remove(DomName.Get(key));
            }

            /// <summary>
            /// Removes all keys and values from the collection.
            /// </summary>
            public void Clear()
            {
                // Delegates so the lazy check in the owner also applies here.
                this.Source.Clear();
            }

            /// <summary>
            /// Determines whether the <see cref="DomName"/> <paramref name="key"/> is in this collection.
            /// </summary>
            /// <param name="key">The <see cref="DomName"/> key.</param>
            /// <returns>whether the <paramref name="key"/> is in the collection.</returns>
            public bool Contains(DomName key) => this.Source.IsInitialized ? this.Source.Data.Keys.Contains(key) : false;

            /// <summary>
            /// Determines whether the non-namespaced <see cref="string"/> <paramref name="key"/> is in this collection.
            /// </summary>
            /// <param name="key">The <see cref="string"/> key.</param>
            /// <returns>whether the <paramref name="key"/> is in the collection.</returns>
            public bool Contains(string key) => this.Source.IsInitialized ? this.Contains(DomName.Get(key)) : false;

            /// <summary>
            /// Swap the specified indexes so that they switch places.
            /// </summary>
            /// <param name="i">The zero-based index within the collection.</param>
            /// <param name="j">The zero-based index within the collection.</param>
            /// <exception cref="MultipleException"><paramref name="i"/> and <paramref name="j"/> are not contained in the collection.</exception>
            public void Swap(int i, int j)
            {
                if (!this.Source.IsInitialized)
                {
                    // Both indexes are reported together, since neither can exist in an empty
                    // collection.
                    var innerExceptions = new Exception[]
                    {
                        new ArgumentValueOutOfRangeException<int>(nameof(i), i, message: $"Index {nameof(i)} is not contained in the collection."),
                        new ArgumentValueOutOfRangeException<int>(nameof(j), j, message: $"Index {nameof(j)} is not contained in the collection.")
                    };

                    throw new MultipleException(innerExceptions);
                }

                // Swap is built from this view's reorder operations, so it follows the same index
                // rules.
                Reorderable.Swap(this, i, j);
            }
        }

        /// <summary>
        /// The attribute keys debug view.
        /// </summary>
        internal sealed class DomNodeAttributesKeyCollectionDebugView
        {
            private readonly DomNodeAttributesKeyCollection collection;

            public DomNodeAttributesKeyCollectionDebugView(DomNodeAttributesKeyCollection collection)
            {
                // The debugger proxy snapshots the keys into an array so the debugger shows them
                // in collection order.
                this.collection = collection.ThrowOnNullArgument(nameof(collection));
            }

            /// <summary>
            /// The items of this collection.
            /// </summary>
            [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
            public DomName[] Items => this.collection.ToArray();
        }

        #endregion DomNodeAttributesKeyCollection Class
    }

    /// <summary>
    /// The attributes debug view.
    /// </summary>
    internal sealed class DomNodeAttributesCollectionDebugView
    {
        private readonly DomNodeAttributesCollection collection;

        public DomNodeAttributesCollectionDebugView(DomNodeAttributesCollection collection)
        {
            // The proxy copies pairs into an array in collection order for the debugger.
            this.collection = collection.ThrowOnNullArgument(nameof(collection));
        }

        /// <summary>
        /// The items of this collection.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public KeyValuePair<DomName, string>[] Items => this.collection.ToArray();
    }
}
