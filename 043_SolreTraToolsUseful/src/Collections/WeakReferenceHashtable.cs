using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections {
    /// <summary>
    /// Cache that holds each value through a weak reference and finds it by a key extracted from
    /// the value itself, so an entry disappears once its value is collected. Reads take no lock;
    /// only swapping in a resized table does.
    /// </summary>
    public sealed class WeakReferenceHashtable<TKey, TValue> where TKey : class where TValue : class {
        public WeakReferenceHashtable(Func<TValue, TKey> extractKey, int capacity)
            : this(extractKey, capacity, EqualityComparer<TKey>.Default) {
        }

        /// <summary>
        /// The capacity is used directly as the bucket count and masked with Length - 1, so it
        /// should be a power of two. Doubling on resize keeps it one.
        /// </summary>
        public WeakReferenceHashtable(Func<TValue, TKey> extractKey, int capacity, IEqualityComparer<TKey> keyComparer) {
            _state = new WeakHashtableState(extractKey, capacity, keyComparer.ThrowOnNullArgument(nameof(keyComparer)));
        }

        /// <summary>
        /// Returns false both when the key is absent and when its value has already been collected,
        /// so callers cannot tell the two apart.
        /// </summary>
        public bool TryGetValue(TKey key, out TValue value) {
            // Get the table to search. This is always safe to do. If we're using an outdated table,
            // all we risk is not finding something that was recently added. But then callers will end up
            // finding it later when they retry the operation with the new table.
            if(_state.TryGetValue(key, out WeakReference<TValue> reference)) {
                // If it was found, check if we can get the target and verify it hasn't expired since
                if(reference == null) {
                    // Special case for entires that were present when the existing table was resized.
                    // We don't have a way to verify if they have expired and own a reference to the
                    // actual value, so we can't do a proper abortive retry loop and instead just
                    // return false and let the caller try again. The resized table should already have
                    // gotten rid of the entry anyway, so we shouldn't really end up in this case often.
                    value = default;
                    return false;
                } else
                    return reference.TryGetTarget(out value);
            } else {
                // Failed to find the target key, just exit failure
                value = default;
                return false;
            }
        }

        /// <summary>
        /// Returns the value now stored for the extracted key, which may be an equal value another
        /// thread added first rather than the argument. The loop ends only once a live value is
        /// returned, resizing as often as needed.
        /// </summary>
        public TValue Add(TValue value) {
            WeakReference<TValue> weakReference = new WeakReference<TValue>(value);
            while(true) {
                // Try to add the value, that will fail if the underlying table is full
                if(_state.TryAdd(weakReference, out WeakReference<TValue> newValue)) {
                    // A missing reference means the entry vanished while we were adding, so just try again
                    if(newValue == null)
                        continue;

                    // Try to return the stored value, which is either ours or one added by someone else.
                    // If it has already expired, fall through and resize the table.
                    if(newValue.TryGetTarget(out TValue existingValue))
                        return existingValue;
                }

                // Resize the existing table. We need to acquire a lock while we do this, since
                // multiple threads need to synchronize the transition to the new table. This is
                // mose likely to happen while the initial cache is being filled up. After that,
                // resizes are a lot less common. We use the lock as a barrier to make sure
                // that if there are multiple threads trying to do the upgrade, the ones which
                // lose the race just discard what they've done rather than overwriting it.
                lock(this) {
                    // Resize returns the same state when the table is not full, so a thread that
                    // lost the race just republishes the table the winner installed.
                    WeakHashtableState tempTable = _state.Resize();
                    // Makes sure the new table is fully built before other threads can see it
                    // through _state.
                    Thread.MemoryBarrier();
                    _state = tempTable;
                }
            }
        }

        /// <summary>
        /// Check then add is not atomic, so createValue may run on several threads at once. Add
        /// keeps only one of the results and the others are discarded.
        /// </summary>
        public TValue GetOrCreate(TKey key, Func<TValue> createValue) {
            createValue.ThrowOnNullArgument(nameof(createValue));
            if(!TryGetValue(key, out TValue existingValue))
                existingValue = Add(createValue());

            return existingValue;
        }

        /// <summary>
        /// One fixed-size generation of the table. Entries are only ever appended, and a full table
        /// is replaced by building a new state rather than grown in place.
        /// </summary>
        private sealed class WeakHashtableState {
            public WeakHashtableState(Func<TValue, TKey> extractKey, int capacity, IEqualityComparer<TKey> keyComparer) {
                _buckets = new int[capacity];
                _entries = new Entry[capacity];
                _extractKey = extractKey;
                _keyComparer = keyComparer;
            }

            /// <summary>
            /// Seals every list end with FullList so that writers still using this table fail their
            /// append and retry against the replacement.
            /// </summary>
            public WeakHashtableState Resize() {
                // There's no reason to resize if the table isn't full yet. Someone else might be able to use
                // this replacement table without us having to allocate a new one 
                if(_numEntries < _buckets.Length)
                    return this;

                // Count number of entries in the table that are still alive, sealing every list on the way
                // so that no further entries get added to this table
                int cLiveEntries = 0;
                for(int i = 0; i < _buckets.Length; i++) {
                    int entryIndex = _buckets[i];
                    // A compare-exchange is used so that an append racing with the seal either
                    // lands before it and gets copied, or sees FullList and fails.
                    if(entryIndex == EndOfList)
                        entryIndex = Interlocked.CompareExchange(ref _buckets[i], FullList, EndOfList);

                    // Index 0 means end of list and -1 means sealed, so the walk stops on either.
                    while(entryIndex > 0) {
                        // The reference might've expired and be null but that's fine since this is just an estimate
                        if(ExtractKeyFromWeakReference(_entries[entryIndex].Value) != null)
                            cLiveEntries++;

                        if(_entries[entryIndex].Next == EndOfList)
                            entryIndex = Interlocked.CompareExchange(ref _entries[entryIndex].Next, FullList, EndOfList);
                        else
                            entryIndex = _entries[entryIndex].Next;
                    }
                }

                // Compute a new size based on that estimate. If less than half of the entries are alive,
                // which should be the common case when there's a lot of cache misses, then we don't
                // grow the table but just use it to make room.
                int newSize;
                // Example: with 8 buckets and 3 live entries, 3 < 4, so the size stays 8 and the
                // rebuild just drops collected entries. With 4 or more live entries it becomes 16.
                if(cLiveEntries < _buckets.Length / 2)
                    // Most entries have expired, so keep the current size to avoid high working sets.
                    newSize = _buckets.Length;
                else {
                    // The table is at least half full, so we reallocate it to twice the size.
                    newSize = _buckets.Length * 2;
                    // Doubling past int.MaxValue wraps to a negative number.
                    if(newSize < 0)
                        throw new OverflowException();
                }

                // Allocate a replacement hashtable state and return it
                WeakHashtableState newTable = new WeakHashtableState(_extractKey, newSize, _keyComparer);
                // Copies entries into the new table. Collected ones are skipped by TryAdd, and
                // duplicates collapse onto the first one.
                for(int i = 0; i < _buckets.Length; i++) {
                    for(int entryIndex = _buckets[i]; entryIndex > 0; entryIndex = _entries[entryIndex].Next)
                        newTable.TryAdd(_entries[entryIndex].Value, out _);
                }

                return newTable;
            }

            public bool TryGetValue(TKey key, out WeakReference<TValue> value) {
                int entryIndex = 0;
                if(FindEntry(ComputeHashCode(key), key, ref entryIndex)) {
                    value = _entries[entryIndex].Value;
                    return true;
                }

                value = null;
                return false;
            }

            /// <summary>
            /// Returns false only when the table has no free slot or the list it needs is sealed,
            /// which is the signal for the caller to resize. On true, newValue holds the stored
            /// reference, or a null reference that has expired.
            /// </summary>
            public bool TryAdd(WeakReference<TValue> value, out WeakReference<TValue> newValue) {
                // Set the default return value to be same as the one we passed in
                newValue = value;

                // Extract the key from the weak reference. If it has been collected, this add operation
                // trivially succeeds since the garbage collected key will never be found.
                if(ExtractKeyFromWeakReference(value) is not TKey key)
                    return true;

                // Find the list that this value should go in
                int hashCode = ComputeHashCode(key);

                // Claim a free entry in the table
                int newEntryIndex = Interlocked.Increment(ref _numEntries);
                // Increment starts from 0, so slot 0 is never handed out and index 0 can stand for
                // end of list. Past capacity the counter keeps rising, and overflow goes negative.
                if(newEntryIndex < 0 || newEntryIndex >= _buckets.Length)
                    return false;

                // Setup the entry with all the required information but leave the next pointer as 0
                _entries[newEntryIndex].Value = value;
                _entries[newEntryIndex].HashCode = hashCode;

                // Make sure the entry is fully written before it becomes reachable from a list, so that
                // anyone else reading the next pointer in the list sees the right information.
                Thread.MemoryBarrier();

                // We're about to rearrange the list the entry belongs in. We can use a compare and swap
                // to make sure that the new item gets appended at the end of the list even in the
                // presence of concurrent additions by other writers, which can be running without a lock.
                int prevEntryIndex = 0;
                // Walks to the end of the list, and starts over from wherever a concurrent append
                // moved the tail, until the append wins or an equal key turns up.
                while(FindEntry(hashCode, key, ref prevEntryIndex) == false) {
                    // We should attempt to update the end of the list, but another thread might've raced
                    // with us and beaten us to adding a value, in which case we need to let that thread win
                    if(prevEntryIndex == 0)
                        prevEntryIndex = Interlocked.CompareExchange(ref _buckets[hashCode & (_buckets.Length - 1)], newEntryIndex, 0);
                    else
                        prevEntryIndex = Interlocked.CompareExchange(ref _entries[prevEntryIndex].Next, newEntryIndex, 0);

                    // If the last added element isn't the end of the list, we need to restart the search
                    // from where it is now, since there might be added duplicates. If it was the end of the
                    // list then we are done.
                    if(prevEntryIndex <= 0)
                        return (prevEntryIndex == 0);
                }

                // If while we were adding a new value someone else had added the same value, we need to
                // return what the other thread added. We do this to ensure that there is no duplication.
                newValue = _entries[prevEntryIndex].Value;
                return true;
            }

            /// <summary>
            /// On a miss, entryIndex is set to the last node visited, or 0 if the list is empty, so
            /// TryAdd knows where to link the new entry.
            /// </summary>
            bool FindEntry(int hashCode, TKey key, ref int entryIndex) {
                // If we had a previous index into the item, use it to pick the list to start looking from.
                // This prevents us from having to do costly rehashing of the item with each access.
                int prevEntryIndex = entryIndex;
                // A non-zero entryIndex resumes from that node instead of rescanning from the
                // bucket head.
                int i =
                    prevEntryIndex == 0 ?
                    _buckets[hashCode & (_buckets.Length - 1)] :
                    prevEntryIndex;

                while(i > 0) {
                    // If this entry had the same hashcode, make sure it really is equal
                    if(_entries[i].HashCode == hashCode) {
                        TKey keyInEntry = ExtractKeyFromWeakReference(_entries[i].Value);
                        // The last node in a list is never unlinked, even when expired, so there
                        // is always a tail for appends to compare against.
                        if(keyInEntry == null) {
                            // If the key is missing and we have more entries, then we need to unlink the
                            // current entry so that we can continue searching
                            if(_entries[i].Next > 0) {
                                // Clear the expired entry and unlink it from the list
                                _entries[i].Value = null;
                                i = _entries[i].Next;

                                if(prevEntryIndex == 0)
                                    _buckets[hashCode & (_buckets.Length - 1)] = i;
                                else
                                    _entries[prevEntryIndex].Next = i;

                                continue;
                            }
                        } else if(_keyComparer.Equals(key, keyInEntry)) {
                            // If the key is the same as the one we found, we found a match!
                            entryIndex = i;
                            return true;
                        }
                    }

                    // Go the next element in the list
                    prevEntryIndex = i;
                    i = _entries[i].Next;
                }

                // If we didn't succeed in finding the entry, we can modify the previous entry index value
                // so that we can set the proper next pointer where the new entry should go
                entryIndex = prevEntryIndex;
                return false;
            }

            /// <summary>
            /// Mixes the comparer's hash with a fixed seed and clears the sign bit, so the masked
            /// bucket index is never negative.
            /// </summary>
            int ComputeHashCode(TKey key) {
                // Initialize accumulator to a fixed starting value
                int hashcode = StartingHash + ((StartingHash << 7) ^ _keyComparer.GetHashCode(key));

                // Permute a bit just to be safe, so that I'm not susceptible to collisions on the lower bits if the number
                // of buckets happens to be a multiple of my accumulator. Also, clear the sign bit, to make my life easier
                // when extracting a bucket index from the hashcode.
                hashcode = hashcode - (hashcode >> 17);
                hashcode = hashcode - (hashcode >> 11);
                hashcode = (hashcode - (hashcode >> 5)) & int.MaxValue;

                return hashcode;
            }

            TKey ExtractKeyFromWeakReference(WeakReference<TValue> reference) {
                return reference != null && reference.TryGetTarget(out TValue target)
                    ? _extractKey(target)
                    : null;
            }

            /// <summary>
            /// Buckets and Next fields hold 0 for an open list end that an append may take, and
            /// FullList once Resize has sealed it.
            /// </summary>
            const int EndOfList = 0;
            const int FullList = -1;

            readonly int[] _buckets;
            readonly Entry[] _entries;
            int _numEntries;
            readonly Func<TValue, TKey> _extractKey;
            readonly IEqualityComparer<TKey> _keyComparer;

            struct Entry {
                public WeakReference<TValue> Value;
                public int HashCode;
                public int Next;
            }
        }

        const int StartingHash = 352654597;
        WeakHashtableState _state;
    }
}
