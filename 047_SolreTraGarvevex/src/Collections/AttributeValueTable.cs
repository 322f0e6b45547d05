using System;
using System.Collections;

using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Collections
{
	/// <summary>
	/// Custom class AttributValueTable:  an IDictionary that only supports ClassAttr as keys.
	/// IDictionary is a generic java-hashtable-like interface; this implementor protects the
	/// implementer from having to jump through extra hoops just to make sure that they watch
	/// the integrity of the pairings they construct (e.g.: key must be ClassAttr, etc.).
	/// This class hides the internal structure (Hashtable) to clients, allowing flexibility within.
	/// </summary>
	public sealed class AttributeValueTable : IDictionary, ICollection, IEnumerable
	{
		/// <summary>
		/// Hashtable allows many readers alongside a single writer. SyncRoot is exposed for callers
		/// that need stronger locking.
		/// </summary>
		private readonly Hashtable internalTable;

		public AttributeValueTable ()
		{
			this.internalTable = new Hashtable();
		}

		public void Add(ClassAttr attribute, object val)
		{
			// A duplicate key throws ArgumentException, so use the indexer to replace an existing
			// value.
			this.internalTable.Add(attribute, val);
		}

		public bool Contains(ClassAttr attribute)
		{
			return this.internalTable.Contains(attribute);
		}

		public object this[ClassAttr attribute]
		{
			get
			{
				// A missing key returns null rather than throwing.
				return this.internalTable[attribute];
			}
			set
			{
				this.internalTable[attribute] = value;
			}
		}

		public void Remove(ClassAttr attribute)
		{
			this.internalTable.Remove(attribute);
		}

		bool ICollection.IsSynchronized
		{
			get { return false; }
		}

		public int Count
		{
			get { return this.internalTable.Count; }
		}

		void ICollection.CopyTo(Array array, int index)
		{
			this.internalTable.CopyTo(array, index);
		}

		public object SyncRoot
		{
			get { return this.internalTable.SyncRoot; }
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			// Yields boxed DictionaryEntry items, the same as IDictionary.GetEnumerator.
			return new AttributeValueTableEnumerator(this.internalTable);
		}

		bool IDictionary.IsReadOnly
		{
			get { return false; }
		}

		void IDictionary.Add(object key, object value)
		{
			// Writes reject any key that is not a ClassAttr, while reads and Contains simply
			// report it as absent.
			if (!(key is ClassAttr))
			{
				throw new ArgumentException("key must be ClassAttr", "key");
			}

			this.Add((ClassAttr)key, value);
		}

		bool IDictionary.Contains(object key)
		{
			if (!(key is ClassAttr))
			{
				return false;
			}

			return this.Contains((ClassAttr)key);
		}

		object IDictionary.this[object key]
		{
			get
			{
				if (!(key is ClassAttr))
				{
					// Same result as a missing key.
					return null;
				}

				return this[(ClassAttr)key];
			}
			set
			{
				if (!(key is ClassAttr))
				{
					throw new ArgumentException("key must be ClassAttr", "key");
				}

				this[(ClassAttr)key] = value;
			}
		}

		IDictionaryEnumerator IDictionary.GetEnumerator()
		{
			return this.internalTable.GetEnumerator();
		}

		void IDictionary.Remove(object key)
		{
			// Accepts any key type, and a key that is not a ClassAttr matches nothing, so nothing
			// is removed.
			this.internalTable.Remove(key);
		}

		public void Clear()
		{
			this.internalTable.Clear();
		}

		public ICollection Values
		{
			get { return this.internalTable.Values; }
		}

		ICollection IDictionary.Keys
		{
			get { return this.internalTable.Keys; }
		}

		bool IDictionary.IsFixedSize
		{
			get { return false; }
		}
	}


	/// <summary>
	/// Exposes only IEnumerator, so the table's enumerator type stays internal.
	/// </summary>
	class AttributeValueTableEnumerator : IEnumerator
	{
		private readonly IDictionaryEnumerator enumerator;

		public AttributeValueTableEnumerator(Hashtable internalTable)
		{
			this.enumerator = internalTable.GetEnumerator();
		}

		#region IEnumerator Members
		public void Reset()
		{
			this.enumerator.Reset();
		}

		public object Current
		{
			get { return this.enumerator.Current; }
		}

		public bool MoveNext()
		{
			return this.enumerator.MoveNext();
		}

		#endregion
	}
}
