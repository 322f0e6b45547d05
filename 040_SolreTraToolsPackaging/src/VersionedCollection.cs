using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace SolreTra.Tools.Packaging
{
    /// <summary>
    /// Represents an immutably versioned collection of items.
    /// The items inside this collection may change; but their version
    /// will never change; instead, new values may be appended under a new version.
    /// </summary>
    /// <typeparam name="TVersion">The type of the version used to index this dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the value stored in this dictionary.</typeparam>
    public class VersionedCollection<TVersion, TValue>
    {
        private readonly OneToManyDictionary<TVersion, TValue> entries =
            new OneToManyDictionary<TVersion, TValue>();

        /// <summary>
        /// The lock is passed in rather than created, so several collections, and their owner, can
        /// share one lock and be updated together.
        /// </summary>
        private readonly ReaderWriterLockSlim readerWriterLock;

        /// <summary>
        /// Gets all of the versions present in this collection.
        /// </summary>
        public IEnumerable<TVersion> Versions
        {
            get
            {
                this.readerWriterLock.EnterReadLock();
                try
                {
                    // A copy of the keys is taken under the read lock, so callers can enumerate
                    // after the lock is released.
                    return entries.Keys.ToArray().Wrap();
                }
                finally
                {
                    this.readerWriterLock.ExitReadLock();
                }
            }
        }

        /// <summary>
        /// Gets all of the values under a particular version.
        /// </summary>
        /// <param name="version">The version to index.</param>
        /// <returns>An enumerable containing all of the items matched under this version.</returns>
        public IEnumerable<TValue> this[TVersion version]
        {
            get
            {
                this.readerWriterLock.EnterReadLock();
                try
                {
                    if (this.entries.TryGetValues(version, out var set))
                    {
                        // The values are copied into an array so the result does not change if the
                        // set is modified later.
                        return set.ToArray();
                    }
                    else
                    {
                        return Enumerable.Empty<TValue>();
                    }
                }
                finally
                {
                    this.readerWriterLock.ExitReadLock();
                }
            }
        }

        internal VersionedCollection(ReaderWriterLockSlim readerWriterLock)
        {
            this.readerWriterLock = readerWriterLock;
        }

        internal void Add(TVersion version, TValue value)
        {
            readerWriterLock.EnterWriteLock();
            try
            {
                this.entries.Add(version, value);
            }
            finally
            {
                readerWriterLock.ExitWriteLock();
            }
        }

        internal void Remove(TVersion version, TValue value)
        {
            readerWriterLock.EnterWriteLock();
            try
            {
                // The third argument to Remove is passed through as true.
                this.entries.Remove(version, value, true);
            }
            finally
            {
                readerWriterLock.ExitWriteLock();
            }
        }

        internal void Clear()
        {
            readerWriterLock.EnterWriteLock();
            try
            {
                this.entries.Clear();
            }
            finally
            {
                readerWriterLock.ExitWriteLock();
            }
        }
    }
}
