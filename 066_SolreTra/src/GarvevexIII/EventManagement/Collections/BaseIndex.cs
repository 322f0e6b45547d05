using System;
using System.Collections;
using System.Threading;

namespace SolreTra.GarvevexIII.EventManagement.Collections
{
	/// <summary>
	/// A class that handles sorting, but not locking.
	/// </summary>
	public abstract class BaseIndex : IIndex, IDisposable
	{
		public BaseIndex()
		{
			items = new ArrayList();
			lookup = new Hashtable();
			sort = true;
		}

		public virtual void Dispose()
		{
			// After Dispose, the collections are null, so any member except Sort throws
			// NullReferenceException.
			items = null;
			lookup = null;
			sort = false;
		}

		/// <summary>
		/// You really only want to call this method inside a writerlock.
		/// </summary>
		public abstract void Load();

		/// <summary>
		/// Adds item to index.
		/// </summary>
		/// <param name="item">Item to add.</param>
		/// <returns>Always zero.</returns>
		public virtual int Add(IEventRepositoryIndexItem item)
		{
			// Hashtable.Add throws ArgumentException on a duplicate identifier, before the list
			// changes, so a duplicate leaves the index unchanged. A null identifier also throws.
			lookup.Add(item.UniqueIdentifier, item);

			bool positioned = false;
			if (sort) // Add item and sort items
			{
				IComparable compareVal = item;
				// This is a linear insertion: the item goes before the first larger element, and
				// equal items go after existing ones. The list stays sorted only while every item
				// compares consistently with the others.
				for (int i=0; i < items.Count; i++)
				{
					if (compareVal.CompareTo(items[i]) < 0)
					{
						items.Insert(i, item);
						positioned = true;
						break;
					}
				}
			}
			// When sorting is off, or no larger element exists, the item is appended at the end.
			if (!positioned)
			{
				items.Add(item);
			}
			return 0;
		}

		/// <summary>
		/// Removes item from index.
		/// </summary>
		/// <param name="user">user name removing ADS event.</param>
		/// <param name="uniqueIdentifier"></param>
		public virtual void Remove(string user, string uniqueIdentifier)
		{
			if (lookup.ContainsKey (uniqueIdentifier))
			{
				IEventRepositoryIndexItem item = (IEventRepositoryIndexItem)lookup[uniqueIdentifier];
				lookup.Remove(uniqueIdentifier);
				items.Remove(item);
			}
		}

		/// <summary>
		/// Clears the collection
		/// </summary>
		public virtual void Clear()
		{
			lookup.Clear();
			items.Clear();
		}

		/// <summary>
		/// Call with a proper <see cref="ReaderWriterLock">ReaderWriterLock</see> before sorting.
		/// </summary>
		/// <remarks>This should upgrade the lock for writing, then downgrade when complete.</remarks>
		/// <param name="rwlock"><see cref="ReaderWriterLock">ReaderWriterLock</see> to be used for sorting.</param>
		/// <exception cref="ArgumentNullException">If <see cref="ReaderWriterLock">ReaderWriterLock</see> is null.</exception>
		/// <exception cref="ArgumentException">If a read lock is not aquired.</exception>
		public virtual void Sort(ReaderWriterLock rwlock)
		{
			if (!sort)
				return;

			if (rwlock == null)
				throw new ArgumentNullException("rwlock");

			// A reader lock must already be held, because the upgrade below needs one. If the
			// writer lock is already held, the method sorts directly without upgrading.
			if (!rwlock.IsReaderLockHeld)
				throw new ArgumentException("ReaderWriterLock needs to call AcquireReaderLock.", "rwlock");

			if (rwlock.IsWriterLockHeld)
			{
				this.Sort();
				return;
			}

			// An infinite timeout blocks until the writer lock is granted. Other readers may act
			// between the upgrade and the downgrade, so state read before this call can be stale.
			LockCookie cookie = rwlock.UpgradeToWriterLock(-1);
			try
			{
				this.Sort();
			}
			finally
			{
				// Restores the caller's reader lock even if Sort throws.
				rwlock.DowngradeFromWriterLock(ref cookie);
			}
		}

		/// <summary>
		/// Sorts the items when sorting is enabled.
		/// Use <see cref="Sort()">Sort()</see> instead of <see cref="Sort(ReaderWriterLock)">Sort(ReaderWriterLock)</see>
		/// if you are not concerned about the locks.
		/// </summary>
		public virtual void Sort()
		{
			if (sort)
				items.Sort();
		}

		/// <summary>
		/// Gets or Sets the current capacity allowed by the collection without resizing.
		/// </summary>
		public virtual int Capacity
		{
			get
			{
				return items.Capacity;
			}
			set
			{
				items.Capacity = value;
				// Rebuilds the lookup table with the new initial size and copies every entry
				// across. Setting a value below Count makes ArrayList throw, before the table is
				// touched.
				Hashtable oldHT = (Hashtable)lookup.Clone();
				lookup = new Hashtable(value);
				foreach(System.Collections.DictionaryEntry item in oldHT)
					lookup.Add(item.Key, item.Value);
			}
		}

		/// <summary>
		/// Gets the count of elements in the collection.
		/// </summary>
		public virtual int Count
		{
			get
			{
				return items.Count;
			}
		}

		/// <summary>
		/// Gets item at the index specified.
		/// </summary>
		public virtual IEventRepositoryIndexItem this[int index]
		{
			get
			{
				return (IEventRepositoryIndexItem)items[index];
			}
		}

		/// <summary>
		/// Gets item with the matching UniqueIdentifier.
		/// </summary>
		/// <remarks>Case sensitive.</remarks>
		public virtual IEventRepositoryIndexItem this[string uniqueIdentifier]
		{
			get
			{
				return (IEventRepositoryIndexItem)lookup[uniqueIdentifier];
			}
		}

		/// <summary>
		/// Determines if object exists in the index
		/// </summary>
		/// <param name="uniqueIdentifier">The UniqueIdentifier (has to be exact case).</param>
		/// <returns>True if the object exists in the index.</returns>
		public virtual bool Contains (string uniqueIdentifier)
		{
			return lookup.ContainsKey(uniqueIdentifier);
		}

		/// <summary>
		/// Identifiers not found in the index are skipped silently. Matching is case sensitive.
		/// </summary>
		public virtual void SetEventsForwarded (FmsEventList list)
		{
			for (int i=0; i < list.Items.Length; i++)
			{
				if (lookup.ContainsKey (list.Items[i].UniqueIdentifier))
					((IEventRepositoryIndexItem)lookup[list.Items[i].UniqueIdentifier]).Forwarded =
						true;
			}
		}

		/// <summary>
		/// Returns the item's state after acknowledging it, or Unknown when the identifier is
		/// absent.
		/// </summary>
		public virtual StateEnum Acknowledge(string user, string uniqueIdentifier)
		{
			if(lookup.ContainsKey(uniqueIdentifier))
			{
				IEventRepositoryIndexItem item = (IEventRepositoryIndexItem)lookup[uniqueIdentifier];
				item.Acknowledge(user);
				return item.State;
			}
			return StateEnum.Unknown;
		}

		public virtual StateEnum Snooze(string user, string uniqueIdentifier, TimeSpan snoozeTime)
		{
			if(lookup.ContainsKey(uniqueIdentifier))
			{
				((IEventRepositoryIndexItem)lookup[uniqueIdentifier]).Snooze(user, snoozeTime);
				// Reports Snoozed without reading back the item's actual state.
				return StateEnum.Snoozed;
			}
			return StateEnum.Unknown;
		}

		protected ArrayList items;
		protected Hashtable lookup;
		protected bool sort;
	}
}
