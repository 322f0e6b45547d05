using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using SolreTra.Tools.Useful.Algorithms;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
namespace SolreTra.Tools.Useful.Collections {
  /// <summary>
  ///   Provides an ordered collection of key-value pairs where there can be one or more values associated with each key.
  /// </summary>
  /// <typeparam name="TKey">The type of keys in the dictionary.</typeparam>
  /// <typeparam name="TValue">
  ///   The type of values in the dictionary.
  /// </typeparam>
  [DebuggerDisplay("Count = {Count}")]
  [DebuggerTypeProxy(typeof (OneToManyOrderedEntriesDictionaryDebugView<,>))]
  public class OneToManyOrderedEntriesDictionary<TKey, TValue> : IOneToManyOrderedEntriesDictionary<TKey, TValue>,
    IEnumerable<KeyValuePair<TKey, TValue>>,
    IShallowCopyable<IOneToManyOrderedEntriesDictionary<TKey, TValue>>,
    IReorderable<KeyValuePair<TKey, TValue>>,
    IAsReadOnly<IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue>>,
    IValueEquatable<IOneToManyOrderedEntriesDictionary<TKey, TValue>>,
    IValueHashable,
    IValueEquatable<IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue>>,
    IShallowCopyable<OneToManyOrderedEntriesDictionary<TKey, TValue>> {
    #region Properties
    /// <summary>
    /// Maps each key to the linked-list entries that carry it, so key lookups and key removal do
    /// not have to walk the list.
    /// </summary>
    private OneToManyDictionary<TKey, Entry> KeyMapping { get; }

    /// <summary>
    ///   Gets a sentinal value tha tis the head of the linked listof entries.
    /// </summary>
    private Entry Entries { get; }

    /// <summary>
    ///   Gets or sets a value pointing to the last element in the collection.
    /// </summary>
    /// <value>
    ///   The last entry.
    /// </value>
    private Entry LastEntry { get; set; }

    /// <summary>
    ///   Gets or sets a value pointing to the last entry accessed with a indexed search.
    /// </summary>
    /// <value>
    ///   The last accessed.
    /// </value>
    /// <remarks>
    ///   This entry is used as a heurisitc when accessing an element in the collection based on an index.  Since a linked
    ///   list is the underlying data structure, arbitrary access via an index is an O(n ^ 2) problem.  Because it is very
    ///   common to search for elements usually in a particular order accessing an entry near one that was recently accessed
    ///   is much faster.
    /// </remarks>
    private Entry LastAccessed { get; set; }

    public IEqualityComparer<TKey> KeyComparer { get; }

    public IEqualityComparer<TValue> ValueComparer { get; }

    /// <summary>
    ///   Gets the number of key-value pairs contained in the collection.
    /// </summary>
    /// <value>
    ///   The number of key-value pairs.
    /// </value>
    public int Count { get; private set; }

    /// <summary>
    ///   Gets or sets a value indicating the index of the entry associated with <see cref="LastAccessed" />.
    /// </summary>
    /// <value>
    ///   The last index of the accessed.
    /// </value>
    private int LastAccessedIndex { get; set; } = -1;

    #endregion

    #region Construction
    /// <summary>
    ///   Initializes a new instance of the <see cref="OneToManyOrderedEntriesDictionary{TKey,TValue}" /> class.
    /// </summary>
    /// <param name="keyComparer">The key comparer to be used.</param>
    /// <param name="valueComparer">The value comparer to be used.</param>
    public OneToManyOrderedEntriesDictionary(
      IEqualityComparer<TKey> keyComparer = null,
      IEqualityComparer<TValue> valueComparer = null) {
      // A null comparer falls back to the value-equality comparer, so keys and values compare by
      // content unless the caller supplies another rule.
      KeyComparer = keyComparer ?? ValueEquatableEqualityComparer<TKey>.Instance;
      ValueComparer = valueComparer ?? ValueEquatableEqualityComparer<TValue>.Instance;
      KeyMapping = new OneToManyDictionary<TKey, Entry>(KeyComparer, null);
      // The head entry is a sentinel holding default key and value; it is never counted, never
      // mapped and never yielded, and real entries always start at Entries.Next.
      Entries = new Entry(default(TKey), default(TValue));
      // With no entries the tail is the sentinel itself, so Add can always insert after LastEntry
      // without a special case for an empty list.
      LastEntry = Entries;
      Keys = new OneToManyOrderedEntriesDictionaryRemovableKeyCollection(this);
      Items = new OneToManyOrderedEntriesDictionaryItems(this);
    }

    /// <summary>
    ///   Initializes a new instance of the <see cref="OneToManyOrderedEntriesDictionary{TKey, TValue}" /> class.
    /// </summary>
    /// <param name="pairs">The pairs that are to be contained by the dictionary.</param>
    /// <param name="keyComparer">The key comparer to be used.</param>
    /// <param name="valueComparer">The value comparer to be used.</param>
    public OneToManyOrderedEntriesDictionary(
      IEnumerable<KeyValuePair<TKey, TValue>> pairs,
      IEqualityComparer<TKey> keyComparer = null,
      IEqualityComparer<TValue> valueComparer = null)
      : this(keyComparer, valueComparer) {
      // Pairs go through Add one by one, so duplicates are kept and insertion order follows the
      // source sequence.
      foreach (var pair in pairs) {
        Add(pair.Key, pair.Value);
      }
    }

    /// <summary>
    ///   Initializes a new instance of the <see cref="OneToManyOrderedEntriesDictionary{TKey, TValue}" /> class.
    /// </summary>
    /// <param name="keyComparer">The key comparer to be used.</param>
    /// <param name="valueComparer">The value comparer to be used.</param>
    /// <param name="pairs">The pairs to be contained in the collection.</param>
    public OneToManyOrderedEntriesDictionary(
      IEqualityComparer<TKey> keyComparer,
      IEqualityComparer<TValue> valueComparer,
      params (TKey Key, TValue Value)[] pairs)
      : this(keyComparer, valueComparer) {
      foreach (var pair in pairs) {
        Add(pair.Key, pair.Value);
      }
    }
    #endregion

    #region IOneToManyOrderedEntriesDictionary<TKey, TValue> Members

    /// <summary>
    ///   Gets the items in this collection.
    /// </summary>
    /// <value>
    ///   The items in this collection.
    /// </value>
    public IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items { get; }

    /// <summary>
    ///   Gets a collection of all the keys.
    /// </summary>
    /// <value>
    ///   A collection of all the keys.
    /// </value>
    public RemovableKeyCollection<TKey> Keys { get; }

    /// <summary>
    ///   Gets all of the values currently associated with the given key.
    /// </summary>
    /// <param name="key">The key for which to look up all associated values.</param>
    /// <returns>
    ///   A collection of all values associated with this given <paramref name="key" />.
    /// </returns>
    public IEnumerable<TValue> this[TKey key] {
      get {
        // A missing key throws rather than yielding an empty sequence; use TryGetValues to test
        // for a key without an exception.
        if (!KeyMapping.TryGetValues(key, out EquatableSet<Entry> values))
          throw new KeyNotFoundException<TKey>(key, nameof(key));
        // The order of the values follows the set kept by KeyMapping, which need not match the
        // order of the entries in the list.
        return values.Select(e => e.Pair.Value);
      }
    }

    /// <summary>
    ///   Adds a key-value pair to the end of the collection.
    /// </summary>
    /// <param name="key">The key of the pair.</param>
    /// <param name="value">The value of the pair.</param>
    public void Add(TKey key, TValue value) {
      // The list is linked before the entry goes into KeyMapping, and LastEntry moves to the new
      // node, so the tail pointer stays right for the next Add.
      LastEntry = LastEntry.InsertAfter(new Entry(key, value));
      KeyMapping.Add(key, LastEntry);
      Count++;
    }

    /// <summary>
    ///   Adds the elements of the specified collection to the end of the collection.
    /// </summary>
    /// <param name="entries">
    ///   The entries to add to the end of the collection. The collection itself cannot be <see langword="null" />.
    /// </param>
    public void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries) {
      entries.ThrowOnNullArgument(nameof(entries));
      foreach (var pair in entries) {
        Add(pair.Key, pair.Value);
      }
    }

    /// <summary>
    ///   Adds the elements of the specified collection to the end of the collection.
    /// </summary>
    /// <param name="pairs">The pairs.</param>
    /// <exception cref="ArgumentNullException">
    ///   <paramref name="pairs" /> is <see langword="null" />.
    /// </exception>
    public void AddRange(params (TKey Key, TValue Value)[] pairs) {
      pairs.ThrowOnNullArgument(nameof(pairs));
      foreach (var pair in pairs) {
        Add(pair.Key, pair.Value);
      }
    }

    /// <summary>
    ///   Removes the element at the specified index.
    /// </summary>
    /// <param name="index">The zero-based index of the element to remove.</param>
    public void RemoveAt(int index) {
      Ensure.IndexInCollection(nameof(index), index, Count);
      // ElementAt counts from the sentinel, so position index + 1 is the entry at zero-based
      // index; for index 0 it is the first real entry.
      RemoveEntry(index, Entries.ElementAt(index + 1));
    }

    /// <summary>
    ///   Gets the index of the specified <see cref="KeyValuePair{TKey, TValue}" /> in the dictionary.
    /// </summary>
    /// <param name="key">The key of the pair.</param>
    /// <param name="value">The value of the pair.</param>
    /// <returns>The index of the matching <see cref="KeyValuePair{TKey, TValue}" />, or a negative value if no match.</returns>
    public int IndexOf(TKey key, TValue value) {
      // An absent key returns -2 and a present key with no matching value returns -1, so callers
      // can tell the two cases apart; both are negative.
      if (!Keys.Contains(key))
        return -2;
      return Entries.Next.IndexOf(p => KeyComparer.Equals(p.Pair.Key, key) && ValueComparer.Equals(p.Pair.Value, value));
    }

    public int IndexOf(TKey key, TValue value, int startIndex) {
      // Searches from startIndex to the end; for Count 5 and startIndex 2 the count is 3.
      return IndexOf(key, value, startIndex, Count - startIndex);
    }

    public int IndexOf(TKey key, TValue value, int startIndex, int count) {
      if (!Keys.Contains(key))
        return -2;
      // A zero count returns -1 before startIndex is checked, so an out-of-range startIndex goes
      // unreported when count is 0.
      if (count == 0)
        return -1;
      Ensure.IndexInCollection(nameof(startIndex), startIndex, Count);
      Ensure.ArgumentRange(nameof(count), count, RangeExceptionStyle.GreaterThanLessThan,
        "0", 0, true, RangeExceptionStyle.DescriptorOnly, "and represent a range within the collection.",
        Count - startIndex, true);
      // The state-preserving lookup keeps a forward scan from moving the index cache away from
      // where other callers left it.
      Entry entry = GetEntryWithoutChangingState(startIndex);
      int i = startIndex;
      for (; count > 0; count--) {
        if (KeyComparer.Equals(entry.Pair.Key, key)) {
          if (ValueComparer.Equals(entry.Pair.Value, value))
            return i;
        }
        i++;
        entry = entry.Next;
      }
      return -1;
    }

    /// <summary>
    ///   Gets the index of the specified <see cref="KeyValuePair{TKey, TValue}" /> in the dictionary.
    /// </summary>
    /// <param name="pair">The <see cref="KeyValuePair{TKey, TValue}" /> who's index is to be found.</param>
    /// <returns>The index of the matching <see cref="KeyValuePair{TKey, TValue}" />, or a negative value if no match.</returns>
    public int IndexOf(KeyValuePair<TKey, TValue> pair) {
      return IndexOf(pair.Key, pair.Value);
    }

    public int LastIndexOf(TKey key, TValue value) {
      if (Count == 0)
        return -2;
      // A backward search over the whole list starts at the last index and covers all Count
      // entries; an empty dictionary returns -2 first, since an index of -1 would fail the range
      // check.
      return LastIndexOf(key, value, Count - 1, Count);
    }

    public int LastIndexOf(TKey key, TValue value, int startIndex) {
      // Covers index 0 through startIndex; for startIndex 4 the count is 5.
      return LastIndexOf(key, value, startIndex, startIndex + 1);
    }

    public int LastIndexOf(TKey key, TValue value, int startIndex, int count) {
      if (!Keys.Contains(key))
        return -2;
      Ensure.IndexInCollection(nameof(startIndex), startIndex, Count);
      Ensure.ArgumentRange(nameof(count), count, RangeExceptionStyle.GreaterThanLessThan,
        "0", 0, true, RangeExceptionStyle.DescriptorOnly, "not extend past the start of the collection",
        startIndex + 1, true);
      Entry entry = GetEntryWithoutChangingState(startIndex);
      // Walks toward the front and stops after count entries or at index 0, whichever comes first,
      // so the loop never reaches the sentinel.
      for (int i = startIndex, c = count; (c > 0) && (i >= 0); i--, c--) {
        if (KeyComparer.Equals(entry.Pair.Key, key)) {
          if (ValueComparer.Equals(entry.Pair.Value, value))
            return i;
        }
        entry = entry.Previous;
      }
      return -1;
    }

    /// <summary>
    ///   Removes all items from the <see cref="IIndexableEnumerable{TValue}" />.
    /// </summary>
    /// <exception cref="NotSupportedException">
    ///   The <see cref="IIndexableEnumerable{TValue}" /> is read-only.
    /// </exception>
    /// <inheritdoc />
    public void Clear() {
      // Every cached pointer is reset together with the list so no later lookup can start from a
      // detached entry.
      KeyMapping.Clear();
      // Next is null only when the list is empty; RemoveTo then has no range to unlink.
      if (Entries.Next != null)
        Entries.Next.RemoveTo(LastEntry);
      LastEntry = Entries;
      LastAccessed = null;
      LastAccessedIndex = -1;
      Count = 0;
    }

    /// <summary>
    ///   Determines whether this dictionary contains the specified key-value pair.
    /// </summary>
    /// <param name="key">The key of the pair to check for.</param>
    /// <param name="value">The value of the pair to check for.</param>
    /// <returns>
    ///   <see langword="true" /> if this dictionary contains the given pair; otherwise, <see langword="false" />.
    /// </returns>
    public bool Contains(TKey key, TValue value) {
      // Any negative result from IndexOf, -1 or -2, counts as not found.
      return IndexOf(key, value) >= 0;
    }

    /// <summary>
    ///   Removes a range of elements from the collection.
    /// </summary>
    /// <param name="startIndex">The index to start removing elements at.</param>
    /// <param name="count">The count of items to remove.</param>
    public void RemoveRange(int startIndex, int count) {
      // A zero count returns before startIndex is checked, so an out-of-range startIndex goes
      // unreported here.
      if (count == 0)
        return;
      Ensure.IndexInCollection(nameof(startIndex), startIndex, Count);
      Ensure.ArgumentRange(nameof(count), count, RangeExceptionStyle.GreaterThanLessThan,
        "0", 0, true, RangeExceptionStyle.DescriptorOnly, "not extend past the end of the collection",
        Count - startIndex, true);
      Entry entry = GetEntryWithoutChangingState(startIndex);
      int i = startIndex;
      // The index stays the same on every pass: once an entry is removed its successor moves to
      // that index, and RemoveEntry hands that successor back.
      for (int c = count; c > 0; c--) {
        entry = RemoveEntry(i, entry);
      }
    }

    /// <summary>
    ///   Retrieves all of the elements that match the conditions defined by the specified predicate.
    /// </summary>
    /// <param name="predicate">
    ///   The <see cref="Func{T,TResult}" /> delegate that defines the conditions of the <see cref="KeyValuePair{TKey, TValue}" /> elements to search for.
    /// </param>
    /// <returns>
    ///   An <see cref="EquatableList{T}" /> containing all the elements that match the
    ///   conditions defined by the specified predicate, if found; otherwise, an empty
    ///   <see cref="EquatableList{T}" />.
    /// </returns>
    /// <exception cref="ArgumentNullException">
    ///   The <paramref name="predicate" /> is <see langword="null" />.
    /// </exception>
    public EquatableList<KeyValuePair<TKey, TValue>> FindAll(
      Func<KeyValuePair<TKey, TValue>, bool> predicate) {
      predicate.ThrowOnNullArgument(nameof(predicate));
      var pairs = new EquatableList<KeyValuePair<TKey, TValue>>(
        new KeyValuePairEqualityComparer<TKey, TValue>(KeyComparer, ValueComparer));
      // Pairs are gathered in list order and the returned list compares them with this
      // dictionary's key and value comparers.
      for (Entry entry = Entries.Next; entry != null; entry = entry.Next) {
        if (predicate(entry.Pair))
          pairs.Add(entry.Pair);
      }
      return pairs;
    }

    IEquatableList<KeyValuePair<TKey, TValue>> IOneToManyOrderedEntriesDictionary<TKey, TValue>.FindAll(
      Func<KeyValuePair<TKey, TValue>, bool> match) {
      return FindAll(match);
    }

    /// <summary>
    ///   Searches the dictionary for a <see cref="KeyValuePair{TKey, TValue}" /> matching the conditions given by the predicate.
    /// </summary>
    /// <param name="match">
    ///   The <see cref="Func{T,Boolean}" /> that describes the conditions of the <see cref="KeyValuePair{TKey, TValue}" />
    ///   sought.
    /// </param>
    /// <param name="result">
    ///   The result, if found; otherwise, set to <see langword="default" /> value.
    /// </param>
    /// <returns>
    ///   <see langword="true" /> if the <see cref="KeyValuePair{TKey, TValue}" /> is found; otherwise, <see langword="false" />.
    /// </returns>
    /// <exception cref="ArgumentNullException">
    ///   The <paramref name="match" /> is <see langword="null" />.
    /// </exception>
    public bool Find(Func<KeyValuePair<TKey, TValue>, bool> match, out KeyValuePair<TKey, TValue> result) {
      match.ThrowOnNullArgument(nameof(match));
      // Only the first matching pair in list order is returned.
      for (Entry entry = Entries.Next; entry != null; entry = entry.Next) {
        if (match(entry.Pair)) {
          result = entry.Pair;
          return true;
        }
      }
      // On a miss result holds the default pair, which cannot be told apart from a stored default
      // pair; the return value is the only signal.
      result = default(KeyValuePair<TKey, TValue>);
      return false;
    }

    /// <summary>
    ///   Searches backwards for a <see cref="KeyValuePair{TKey, TValue}" /> that matches the conditions defined by the
    ///   specified
    ///   predicate, and returns the zero-based index of the last occurrence within the range
    ///   of elements that extends from the specified index to the first
    ///   <see cref="KeyValuePair{TKey, TValue}" />.
    /// </summary>
    /// <param name="startIndex">The zero-based starting index of the backward search.</param>
    /// <param name="count">The number of elements in the section to search.</param>
    /// <param name="match">The predicate that defines the conditions of the <see cref="KeyValuePair{TKey, TValue}" /> to search for.</param>
    /// <returns>
    ///   The zero-based index of the last <see cref="KeyValuePair{TKey, TValue}" /> that matches the conditions defined by the
    ///   specified
    ///   predicate, if found; otherwise, -1.
    /// </returns>
    /// <exception cref="ArgumentNullException">
    ///   The <paramref name="match" /> is <see langword="null" />.
    /// </exception>
    public int FindLastIndex(int startIndex, int count, Func<KeyValuePair<TKey, TValue>, bool> match) {
      match.ThrowOnNullArgument(nameof(match));
      Ensure.IndexInCollection(nameof(startIndex), startIndex, Count);
      Ensure.ArgumentRange(nameof(count), count, RangeExceptionStyle.GreaterThanLessThan,
        "0", 0, true, RangeExceptionStyle.DescriptorOnly, "represent a range within the collection",
        startIndex + 1, true);
      // Starting with the state-preserving lookup keeps a backward scan from leaving the cache at
      // its far end.
      Entry entry = GetEntryWithoutChangingState(startIndex);
      int i = startIndex;
      for (int c = count; c > 0; c--) {
        if (match(entry.Pair))
          return i;
        entry = entry.Previous;
        i--;
      }
      return -1;
    }

    /// <summary>
    ///   Searches backwards for a <see cref="KeyValuePair{TKey, TValue}" /> that matches the conditions defined by the
    ///   specified
    ///   predicate, and returns the zero-based index of the last occurrence within the range
    ///   of elements in the that extends from the first element through the specified index.
    /// </summary>
    /// <param name="startIndex">The zero-based starting index of the backward search.</param>
    /// <param name="match">The predicate that defines the conditions of the <see cref="KeyValuePair{TKey, TValue}" /> to search for.</param>
    /// <returns>
    ///   The zero-based index of the last <see cref="KeyValuePair{TKey, TValue}" /> that matches the conditions defined by the
    ///   specified
    ///   predicate, if found; otherwise, -1.
    /// </returns>
    public int FindLastIndex(int startIndex, Func<KeyValuePair<TKey, TValue>, bool> match) {
      // Searches index 0 through startIndex; for startIndex 3 the count is 4.
      return FindLastIndex(startIndex, startIndex + 1, match);
    }

    /// <summary>
    ///   Searches backwards for a <see cref="KeyValuePair{TKey, TValue}" /> that matches the conditions defined by the
    ///   specified
    ///   predicate, and returns the zero-based index of the last occurrence within the range
    ///   of elements in the that extends from the first element through the specified index.
    /// </summary>
    /// <param name="match">The predicate that defines the conditions of the <see cref="KeyValuePair{TKey, TValue}" /> to search for.</param>
    /// <returns>
    ///   The zero-based index of the last <see cref="KeyValuePair{TKey, TValue}" /> that matches the conditions defined by the
    ///   specified
    ///   predicate, if found; otherwise, -1.
    /// </returns>
    public int FindLastIndex(Func<KeyValuePair<TKey, TValue>, bool> match) {
      // On an empty dictionary startIndex is -1, which the index check rejects.
      return FindLastIndex(Count - 1, Count, match);
    }

    /// <summary>
    /// Unlinks one entry and keeps Count, LastEntry, the index cache and KeyMapping in step. An
    /// index of -1 means the caller does not know the position, so the cache is dropped rather than
    /// left pointing at a wrong index.
    /// </summary>
    private Entry RemoveEntry(int index, Entry e) {
      Count--;
      if (index == -1) {
        LastAccessed = null;
        LastAccessedIndex = -1;
      } else if (index == LastAccessedIndex) {
        if (LastAccessed.Next != null) {
          LastAccessed = LastAccessed.Next;
        } else if ((LastAccessed.Previous != null) && (LastAccessed.Previous != Entries)) {
          LastAccessed = LastAccessed.Previous;
          LastAccessedIndex--;
        } else {
          LastAccessed = null;
          LastAccessedIndex = -1;
        }
      } else if (index < LastAccessedIndex) {
        // Removing an entry before the cached one shifts the cached entry down one position.
        LastAccessedIndex--;
      }
      // The tail moves back first so that, when the last real entry goes, LastEntry becomes the
      // sentinel.
      if (e == LastEntry)
        LastEntry = e.Previous;
      KeyMapping.Remove(e.Pair.Key, e, true);
      // Returns the entry that followed the removed one, which is how RemoveRange steps forward.
      return e.RemoveElement();
    }

    /// <summary>
    /// Walks to index from whichever of the front, the tail or the last accessed entry is closest,
    /// then records the result as the new cache. Example: for Count 100, index 60 and a cache at
    /// 55, the walk starts from the cache and takes 5 steps, not 60 from the front or 39 from the
    /// tail.
    /// </summary>
    private Entry GetEntry(int index) {
      int startDistance = index;
      int endDistance = Count - index - 1;
      // With no cache the distance is int.MaxValue, so the front or tail always wins.
      int lastAccessedDistance = LastAccessedIndex == -1 ? int.MaxValue : Math.Abs(index - LastAccessedIndex);
      Entry entry = null;
      int entryIndex;
      // Find the closest element;
      var minDistance = Math.Min(lastAccessedDistance, Math.Min(startDistance, endDistance));
      // Ties go to the front, then to the tail, and the cache is used only when it is strictly
      // closer.
      if (minDistance == startDistance) {
        entry = Entries.Next;
        entryIndex = 0;
      } else if (minDistance == endDistance) {
        entry = LastEntry;
        entryIndex = Count - 1;
      } else {
        entry = LastAccessed;
        entryIndex = LastAccessedIndex;
      }
      // The loop assumes index is in range; callers check it first, because an out-of-range index
      // would walk off the list.
      while (true) {
        if (entryIndex == index) {
          LastAccessed = entry;
          LastAccessedIndex = index;
          return entry;
        }
        if (entryIndex < index) {
          entry = entry.Next;
          entryIndex++;
        } else {
          entry = entry.Previous;
          entryIndex--;
        }
      }
    }

    /// <summary>
    ///   Gets the entry no matter the state of the collection.
    /// </summary>
    /// <param name="index">The index.</param>
    /// <returns>The <see cref="Entry" /> for the given <paramref name="index" />.</returns>
    /// <remarks>
    ///   When iterating backwards through the collection be sure to call this
    ///   to set a test point rather than using <see cref="GetEntry" /> this will
    ///   keep the collection from always becoming an O(n^2)
    /// </remarks>
    private Entry GetEntryWithoutChangingState(int index) {
      // The cache is saved and put back so a one-off lookup does not move it away from where a
      // sequential reader is working.
      Entry originalLastAccessed = LastAccessed;
      int originalLastAccessedIndex = LastAccessedIndex;
      Entry ret = GetEntry(index);
      LastAccessed = originalLastAccessed;
      LastAccessedIndex = originalLastAccessedIndex;
      return ret;
    }

    /// <summary>
    ///   Creates a shallow copy of a range of elements in the source collection.
    /// </summary>
    /// <param name="startIndex">The zero-based index at which the range starts.</param>
    /// <param name="count">The number of elements in the range.</param>
    /// <returns>
    ///   An <see cref="EquatableList{T}" /> containing the specified
    ///   range of elements from the collection.
    /// </returns>
    public EquatableList<KeyValuePair<TKey, TValue>> GetRange(int startIndex, int count) {
      Ensure.IndexInCollection(nameof(startIndex), startIndex, Count);
      Ensure.ArgumentRange(nameof(count), count, RangeExceptionStyle.GreaterThanLessThan,
        "0", 0, true, RangeExceptionStyle.DescriptorOnly, "and represent a range within the collection.",
        Count - startIndex, true);
      // Walks from the front without touching the index cache.
      Entry entry = Entries.Next;
      for (; startIndex > 0; startIndex--) {
        entry = entry.Next;
      }
      var list = new EquatableList<KeyValuePair<TKey, TValue>>(
        new KeyValuePairEqualityComparer<TKey, TValue>(KeyComparer, ValueComparer));
      for (; count > 0; count--) {
        list.Add(entry.Pair);
        entry = entry.Next;
      }
      return list;
    }

    IEquatableList<KeyValuePair<TKey, TValue>> IOneToManyOrderedEntriesDictionary<TKey, TValue>.GetRange(
      int startIndex, int count) {
      return GetRange(startIndex, count);
    }

    /// <summary>
    /// Removes only the first matching pair in list order; the running index keeps the cache
    /// correct.
    /// </summary>
    public bool Remove(TKey key, TValue value) {
      Entry entry = Entries.Next;
      int index = 0;
      for (; entry != null; entry = entry.Next) {
        if (KeyComparer.Equals(entry.Pair.Key, key)) {
          if (ValueComparer.Equals(entry.Pair.Value, value)) {
            RemoveEntry(index, entry);
            return true;
          }
        }
        index++;
      }
      return false;
    }

    /// <summary>
    /// After a removal the loop steps back to the previous entry and index, so the following entry
    /// is checked next instead of being skipped.
    /// </summary>
    public bool RemoveAll(TKey key, TValue value) {
      Entry entry = Entries.Next;
      bool removedAny = false;
      for (int i = 0; entry != null; entry = entry.Next) {
        if (KeyComparer.Equals(entry.Pair.Key, key)) {
          if (ValueComparer.Equals(entry.Pair.Value, value)) {
            Entry previous = entry.Previous;
            RemoveEntry(i, entry);
            // Together with the i++ below, the index stays the same, since the next entry now
            // holds the removed entry's position.
            i--;
            entry = previous;
            removedAny = true;
          }
        }
        i++;
      }
      return removedAny;
    }

    /// <summary>
    ///   Inserts an element into the dictionary at the specified index.
    /// </summary>
    /// <param name="index">The zero-based index at which the item should be inserted.</param>
    /// <param name="key">
    ///   The item to insert.
    /// </param>
    public void Insert(int index, TKey key, TValue value) {
      // The last argument permits index == Count, which appends to the end.
      Ensure.IndexInCollection(nameof(index), index, Count, true);
      // Starting at the sentinel and taking index steps lands on the entry just before the insert
      // position, or on the sentinel itself for index 0.
      Entry entry = Entries;
      for (int i = 0; i < index; i++) {
        entry = entry.Next;
      }
      var newEntry = new Entry(key, value);
      entry.InsertAfter(newEntry);
      // Only an insert at the end changes the tail.
      if (index == Count)
        LastEntry = newEntry;
      // An insert at or before the cached index pushes the cached entry one position later.
      if (index <= LastAccessedIndex)
        LastAccessedIndex++;
      KeyMapping.Add(key, newEntry);
      Count++;
    }

    /// <summary>
    ///   Uses a binary search algorithm to locate a specific element in a range of elements in
    ///   the dictionary.  The search begins at a specific entry, and includes a specified number
    ///   of elements.
    /// </summary>
    /// <param name="startIndex">The zero-based starting index of the range to search.</param>
    /// <param name="count">The length of the range to search.</param>
    /// <param name="pair">The object to locate.  This must be a <see cref="KeyValuePair{TKey,TValue}" />.</param>
    /// <param name="comparison">
    ///   The <see cref="Comparison{T}" /> the implementation to use when comparing elements.
    /// </param>
    /// <returns>The index of the given <paramref name="pair" /> within the collection.</returns>
    /// <remarks>
    ///   This method assumes that the dictionary is sorted.  If so, it uses a binary search
    ///   algorith to find the item's index.  The search is <b>unsafe</b>  and results may vary
    ///   if the dictionary is not pre-sorted.  Check the return value to validate that the
    ///   item was found. (Zero is a valid return value.)
    /// </remarks>
    public int BinarySearch(int startIndex, int count, KeyValuePair<TKey, TValue> pair,
      Comparison<KeyValuePair<TKey, TValue>> comparison) {
      // Each probe goes through GetEntry, so the index cache keeps consecutive probes short; the
      // pair is passed first, so the comparison is applied as comparison(pair, element).
      return Algorithms.BinarySearch.Find(startIndex, count, i => GetEntry(i).Pair, kvp => comparison(pair, kvp),
        out KeyValuePair<TKey, TValue> _);
    }

    /// <summary>
    ///   Performs a binary search
    /// </summary>
    /// <param name="pair">The pair to locate.</param>
    /// <param name="comparison">The comparison to use when comparing elements.</param>
    /// <returns>The index of the given <paramref name="pair" /> within the collection.</returns>
    public int BinarySearch(KeyValuePair<TKey, TValue> pair, Comparison<KeyValuePair<TKey, TValue>> comparison) {
      return Algorithms.BinarySearch.Find(0, Count, i => GetEntry(i).Pair, kvp => comparison(pair, kvp),
        out KeyValuePair<TKey, TValue> _);
    }

    /// <summary>
    ///   Sorts the elements in a range of the dictionary using the specified comparison.
    /// </summary>
    /// <param name="startIndex">The zero-based starting index of the range to sort.</param>
    /// <param name="count">The length of the range to sort (or zero to sort entire dictionary).</param>
    /// <param name="comparison">The comparison to use when comparing elements.</param>
    /// <exception cref="ArgumentNullException">
    ///   <paramref name="comparison" /> is <see langword="null" />
    /// </exception>
    public void Sort(int startIndex, int count, Comparison<KeyValuePair<TKey, TValue>> comparison) {
      // The range check runs before the null-comparison check, so a bad range is reported even
      // when comparison is null.
      Ensure.RangeInCollection(nameof(startIndex), startIndex, nameof(count), count, Count);
      comparison.ThrowOnNullArgument(nameof(comparison));
      if (Count == 0)
        return;
      // The entries are copied into a list, sorted as a range there, then every entry is unlinked
      // and relinked in the new order. Entries are moved, not rebuilt, so KeyMapping stays valid
      // without changes.
      var entries = Entries.Next.ToList();
      entries.Sort(startIndex, count, Comparer<Entry>.Create((a, b) => comparison(a.Pair, b.Pair)));
      foreach (var entry in entries)
        entry.RemoveElement();
      var next = Entries;
      foreach (var entry in entries)
        next = next.InsertAfter(entry);
      // After relinking, the last entry inserted is the tail; the cache is dropped because
      // positions have changed.
      LastEntry = next;
      LastAccessed = null;
      LastAccessedIndex = -1;
    }

    /// <summary>
    ///   Sorts the elements in a range of the dictionary using the specified comparison.
    /// </summary>
    /// <param name="comparison">The comparison to use when comparing elements.</param>
    /// <exception cref="ArgumentNullException">
    ///   <paramref name="comparison" /> is <see langword="null" />
    /// </exception>
    public void Sort(Comparison<KeyValuePair<TKey, TValue>> comparison) {
      Sort(0, Count, comparison);
    }

    /// <summary>
    ///   Moves the item at the given index to the end of the collection
    /// </summary>
    /// <param name="index">The index source.</param>
    /// <param name="destinationIndex">The destination position.</param>
    public void Reorder(int index, int destinationIndex) {
      // destinationIndex is checked against Count - 1 because one entry is removed before the
      // insert.
      Ensure.IndexInCollection(nameof(index), index, Count);
      Ensure.ArgumentRange(nameof(destinationIndex), destinationIndex, RangeExceptionStyle.GreaterThanLessThan,
        "0", 0, true, RangeExceptionStyle.DescriptorOnly,
        "be one less than the size of the collection", Count - 1, true);
      // The pair is read before RemoveAt so it can be reinserted; the new entry replaces the old
      // one in KeyMapping.
      KeyValuePair<TKey, TValue> pair = Items[index];
      RemoveAt(index);
      Insert(destinationIndex, pair.Key, pair.Value);
    }

    /// <summary>
    ///   Moves the specified item to the first position in the collection.
    /// </summary>
    /// <param name="pair">The <see cref="KeyValuePair{TKey, TValue}" /> to move to the first position.</param>
    /// <remarks>
    ///   This method is inverse to the <see cref="EquatableList{T}.MoveToLast" /> method.  If more than one
    ///   copy of <paramref name="pair" /> exists in the dictionary, only the first will be moved.
    /// </remarks>
    /// <exception cref="ArgumentException">The given value was not found in the list.</exception>
    public void MoveToFirst(KeyValuePair<TKey, TValue> pair) {
      Entry entry = Entries.Next;
      // Finds the first entry in list order matching both key and value; if none matches, entry
      // ends up null.
      for (; entry != null; entry = entry.Next) {
        if (KeyComparer.Equals(pair.Key, entry.Pair.Key)) {
          if (ValueComparer.Equals(pair.Value, entry.Pair.Value))
            break;
        }
      }
      entry.ThrowOnNull(() => new ArgumentException("The given value was not found in the list.", nameof(pair)));
      // RemoveEntry also lowers Count and removes the entry from KeyMapping, so both are restored
      // after the relink. An index of -1 clears the cache, because every position shifts.
      RemoveEntry(-1, entry);
      Entries.InsertAfter(entry);
      // If the moved entry was the only one, RemoveEntry left the sentinel as the tail, so the
      // tail becomes that entry again.
      if (LastEntry == Entries)
        LastEntry = entry;
      KeyMapping.Add(entry.Pair.Key, entry);
      Count++;
    }

    /// <summary>
    ///   Moves the specified item to the first position in the collection.
    /// </summary>
    /// <param name="index">The index to move to the first position.</param>
    public void MoveIndexToFirst(int index) {
      Ensure.IndexInCollection(nameof(index), index, Count);
      // Walks from the front directly rather than through GetEntry, since the cache is cleared
      // anyway once the entry moves.
      Entry entry = Entries.Next;
      int i = 0;
      while (i < index) {
        i++;
        entry = entry.Next;
      }
      // The same unlink, relink and re-register steps as MoveToFirst, done for a position.
      RemoveEntry(-1, entry);
      Entries.InsertAfter(entry);
      if (LastEntry == Entries)
        LastEntry = entry;
      KeyMapping.Add(entry.Pair.Key, entry);
      Count++;
    }

    /// <summary>
    ///   Moves the specified item to the last position in the dictionary.
    /// </summary>
    /// <param name="pair">The pair to move to the last position.</param>
    /// <remarks>
    ///   This method is inverse to the <see cref="EquatableList{T}.MoveToFirst" /> method.  If more than one copy of
    ///   <paramref name="pair" /> exists in the dictionary, only the first will be moved.
    /// </remarks>
    /// <exception cref="ArgumentException">The given value was not found in the list.</exception>
    public void MoveToLast(KeyValuePair<TKey, TValue> pair) {
      Entry entry = Entries.Next;
      for (; entry != null; entry = entry.Next) {
        if (KeyComparer.Equals(pair.Key, entry.Pair.Key)) {
          if (ValueComparer.Equals(pair.Value, entry.Pair.Value))
            break;
        }
      }
      entry.ThrowOnNull(() => new ArgumentException("The given value was not found in the list.", nameof(pair)));
      // RemoveEntry may move LastEntry back first, so appending after the updated tail puts the
      // entry at the end even when it already was the last entry.
      RemoveEntry(-1, entry);
      LastEntry = LastEntry.InsertAfter(entry);
      KeyMapping.Add(entry.Pair.Key, entry);
      Count++;
    }

    /// <summary>
    ///   Moves the specified item to the first position in the collection.
    /// </summary>
    /// <param name="index">The index to move to the last position.</param>
    public void MoveIndexToLast(int index) {
      Ensure.IndexInCollection(nameof(index), index, Count);
      Entry entry = Entries.Next;
      int i = 0;
      while (i < index) {
        i++;
        entry = entry.Next;
      }
      RemoveEntry(-1, entry);
      // Appends after the tail that RemoveEntry has already adjusted, so moving the current last
      // entry leaves it last.
      LastEntry = LastEntry.InsertAfter(entry);
      KeyMapping.Add(entry.Pair.Key, entry);
      Count++;
    }

    /// <summary>
    ///   Reverses the order of all elements in the <see cref="OneToManyOrderedEntriesDictionary{TKey, TValue}" />.
    /// </summary>
    public void Reverse() {
      Reverse(0, Count);
    }

    /// <summary>
    ///   Reverses the order of a range of elements in the <see cref="OneToManyOrderedEntriesDictionary{TKey, TValue}" />,
    ///   starting at the specified index and count.
    /// </summary>
    /// <param name="startIndex">The index at which to start reversing elements.</param>
    /// <param name="count">The number of elements to reverse</param>
    public void Reverse(int startIndex, int count) {
      // The only call allowed on an empty dictionary is Reverse(0, Count), which does nothing.
      if ((Count == 0) && (startIndex == 0))
        return;
      Ensure.IndexInCollection(nameof(startIndex), startIndex, Count);
      Ensure.ArgumentRange(nameof(count), count, RangeExceptionStyle.GreaterThanLessThan,
        "0", 0, true, RangeExceptionStyle.DescriptorOnly, "and represent a range within the collection.",
        Count - startIndex, true);
      Entry entry = GetEntryWithoutChangingState(startIndex);
      // The entry before the range, possibly the sentinel, is the anchor the reversed entries are
      // relinked after.
      Entry next = entry.Previous;
      // The range is copied in reverse order before any entry is unlinked, because unlinking would
      // break the walk through the range.
      var reversedEntries = entry.Take(count).Reverse().ToList();
      foreach (Entry e in reversedEntries)
        e.RemoveElement();
      var current = next;
      foreach (var e in reversedEntries)
        current = current.InsertAfter(e);
      // If the last relinked entry has nothing after it, the range reached the end and that entry
      // is the new tail.
      if (current.Next == null)
        LastEntry = current;
      LastAccessed = null;
      LastAccessedIndex = -1;
    }

    /// <summary>
    ///   Returns all of the values associated with the given key.
    /// </summary>
    /// <param name="key">The key for which to look up all values.</param>
    /// <param name="values">
    ///   An enumerable containing all of the values associated with the key, or <see langword="null" />
    ///   if no match is found.
    /// </param>
    /// <returns>
    ///   <see langword="true" /> if the key exists, <see langword="false" /> otherwise.  The return value can be used
    ///   to distinguish between an empty collection from not finding any values at all.
    /// </returns>
    public bool TryGetValues(TKey key, out EquatableList<TValue> values) {
      // A missing key sets values to null and returns false, which separates it from a key that
      // has values.
      if (!KeyMapping.TryGetValues(key, out var entries)) {
        values = null;
        return false;
      }
      // The values come out in KeyMapping's set order, not list order, and are copied into a new
      // list that later changes to this dictionary do not affect.
      values = new EquatableList<TValue>(entries.Select(e => e.Pair.Value), ValueComparer);
      return true;
    }

    bool IOneToManyOrderedEntriesDictionary<TKey, TValue>.TryGetValues(TKey key,
      out IEquatableList<TValue> values) {
      bool ret = TryGetValues(key, out var v);
      values = v;
      return ret;
    }

    IOneToManyOrderedEntriesDictionary<TKey, TValue>
      IShallowCopyable<IOneToManyOrderedEntriesDictionary<TKey, TValue>>.Copy() {
      return new OneToManyOrderedEntriesDictionary<TKey, TValue>(this, KeyComparer, ValueComparer);
    }
    #endregion

    #region IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue> Members
    public IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue> AsReadOnly() {
      return new OneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue>(this);
    }

    /// <summary>
    ///   Determines whether the specified <see cref="IOneToManyOrderedEntriesDictionary{TKey, TValue}" />, is equal to this
    ///   instance.
    /// </summary>
    /// <param name="other">
    ///   The <see cref="IOneToManyOrderedEntriesDictionary{TKey, TValue}" /> to check against.
    /// </param>
    /// <returns>
    ///   <see langword="true" /> if the contents of the collections are the same, <see langword="false" /> otherwise.
    /// </returns>
    public bool ValueEquals(IOneToManyOrderedEntriesDictionary<TKey, TValue> other) {
      if (other == null)
        return false;
      if (Count != other.Count)
        return false;
      // Items count as equal only when both this dictionary's comparers and the other's agree.
      var keyComparer = new MultiEqualityComparer<TKey>(KeyComparer, other.KeyComparer);
      var valueComparer = new MultiEqualityComparer<TValue>(ValueComparer, other.ValueComparer);
      using (IEnumerator<KeyValuePair<TKey, TValue>> enumerator1 = Items.GetEnumerator()) {
        using (IEnumerator<KeyValuePair<TKey, TValue>> enumerator2 = other.Items.GetEnumerator()) {
          bool e1;
          bool e2;
          // The non-short-circuit & calls both MoveNext on every pass, so e1 and e2 always show
          // whether each side still has items.
          while (((e1 = enumerator1.MoveNext()) & (e2 = enumerator2.MoveNext())) != false) {
            KeyValuePair<TKey, TValue> pair1 = enumerator1.Current;
            KeyValuePair<TKey, TValue> pair2 = enumerator2.Current;
            if (!keyComparer.Equals(pair1.Key, pair2.Key) || !valueComparer.Equals(pair1.Value, pair2.Value))
              return false;
          }
          // If one sequence ends first the dictionaries differ; Count is compared beforehand, so
          // this is a further check.
          if (e1 != e2)
            return false;
        }
      }
      return true;
    }

    /// <summary>
    ///   Determines whether the specified <see cref="IOneToManyOrderedEntriesReadOnlyDictionary{TKey, TValue}" />, is equal to this
    ///   instance.
    /// </summary>
    /// <param name="other">
    ///   The <see cref="IOneToManyOrderedEntriesReadOnlyDictionary{TKey, TValue}" /> to check against.
    /// </param>
    /// <returns>
    ///   <see langword="true" /> if the contents of the collections are the same, <see langword="false" /> otherwise.
    /// </returns>
    public bool ValueEquals(IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue> other) {
      if (other == null)
        return false;
      if (Count != other.Count)
        return false;
      var keyComparer = new MultiEqualityComparer<TKey>(KeyComparer, other.KeyComparer);
      var valueComparer = new MultiEqualityComparer<TValue>(ValueComparer, other.ValueComparer);
      using (IEnumerator<KeyValuePair<TKey, TValue>> enumerator1 = Items.GetEnumerator()) {
        using (IEnumerator<KeyValuePair<TKey, TValue>> enumerator2 = other.Items.GetEnumerator()) {
          bool e1;
          bool e2;
          while (((e1 = enumerator1.MoveNext()) & (e2 = enumerator2.MoveNext())) != false) {
            KeyValuePair<TKey, TValue> pair1 = enumerator1.Current;
            KeyValuePair<TKey, TValue> pair2 = enumerator2.Current;
            if (!keyComparer.Equals(pair1.Key, pair2.Key) || !valueComparer.Equals(pair1.Value, pair2.Value))
              return false;
          }
          if (e1 != e2)
            return false;
        }
      }
      return true;
    }

    /// <summary>
    ///   Gets the hash code of the value of this instance.
    /// </summary>
    /// <returns>
    ///   The hash code of the value of this instance.
    /// </returns>
    public int GetValueHashCode() {
      // Hashes key and value alternately in list order, so the same pairs in another order almost
      // always give another hash, in line with ValueEquals, which compares in order.
      var ret = 2135208985;
      foreach (KeyValuePair<TKey, TValue> pair in this) {
        // Unchecked int arithmetic wraps on overflow, which a hash allows.
        ret = (ret * -1521134295) + KeyComparer.GetHashCode(pair.Key);
        ret = (ret * -1521134295) + ValueComparer.GetHashCode(pair.Value);
      }
      return ret;
    }

    /// <summary>
    ///   Copies this instance.
    /// </summary>
    /// <returns>
    ///   A copy of the object.
    /// </returns>
    /// <remarks>
    ///   This is a shallow copy.  Copying the contents of the collection is left
    ///   to the caller.
    /// </remarks>
    public OneToManyOrderedEntriesDictionary<TKey, TValue> Copy() {
      // Builds a new dictionary with the same comparers and the same pairs in order; the keys and
      // values themselves are shared, not copied.
      return new OneToManyOrderedEntriesDictionary<TKey, TValue>(this, KeyComparer, ValueComparer);
    }
    #endregion

    #region IEnumerable<KeyValuePair<TKey, TValue>> Members
    /// <summary>
    ///   Returns an enumerator that iterates through the key-value pairs in order.
    /// </summary>
    /// <returns>
    ///   An enumerator over the key-value pairs.
    /// </returns>
    public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator() {
      // With no entries Entries.Next is null, so an empty enumerator is returned instead of
      // enumerating from null.
      if (Count == 0)
        return Enumerable.Empty<KeyValuePair<TKey, TValue>>().GetEnumerator();
      return Entries.Next.Select(e => e.Pair).GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator() {
      return GetEnumerator();
    }
    #endregion

    /// <summary>
    ///   Creates a new dictionary containing the pairs that match the given predicate.
    /// </summary>
    /// <param name="predicate">
    ///   The predicate, given each pair and its index, that decides whether the pair is included.
    /// </param>
    /// <returns>A new dictionary holding the matching pairs in their original order.</returns>
    /// <exception cref="ArgumentNullException">
    ///   The <paramref name="predicate" /> is <see langword="null" />.
    /// </exception>
    public OneToManyOrderedEntriesDictionary<TKey, TValue> Subset(Func<KeyValuePair<TKey, TValue>, int, bool> predicate) {
      predicate.ThrowOnNullArgument(nameof(predicate));
      Entry entry = Entries.Next;
      var pairs = new List<KeyValuePair<TKey, TValue>>();
      int i = 0;
      for (; entry != null; entry = entry.Next) {
        if (predicate(entry.Pair, i))
          pairs.Add(entry.Pair);
        i++;
      }
      // The subset is built with null comparers, so it uses the default value-equality comparers
      // rather than this dictionary's.
      return new OneToManyOrderedEntriesDictionary<TKey, TValue>(pairs, null, null);
    }

    IOneToManyOrderedEntriesDictionary<TKey, TValue> IOneToManyOrderedEntriesDictionary<TKey, TValue>.Subset(
      Func<KeyValuePair<TKey, TValue>, int, bool> predicate) {
      return Subset(predicate);
    }

    /// <summary>
    ///   Swaps the elements at the two given indices.
    /// </summary>
    /// <param name="i">The index of the first element.</param>
    /// <param name="j">The index of the second element.</param>
    public void Swap(int i, int j) {
      Reorderable.Swap(this, i, j);
    }

    #region Private classes
    /// <summary>
    /// A list node holding one key-value pair; the pair cannot change, so changing an entry means
    /// replacing it.
    /// </summary>
    private sealed class Entry : LinkedListElement<Entry> {
      #region Properties
      public KeyValuePair<TKey, TValue> Pair { get; }
      #endregion

      public Entry(TKey key, TValue value) {
        Pair = new KeyValuePair<TKey, TValue>(key, value);
      }

      public override string ToString() {
        return $"{{{Pair.Key}, {Pair.Value}}}";
      }
    }

    private class OneToManyOrderedEntriesDictionaryRemovableKeyCollection : RemovableKeyCollection<TKey> {
      #region Properties

      private OneToManyOrderedEntriesDictionary<TKey, TValue> Source { get; }
      #endregion

      public OneToManyOrderedEntriesDictionaryRemovableKeyCollection(OneToManyOrderedEntriesDictionary<TKey, TValue> source) {
        Source = source;
      }

      #region Overrides of RemovableKeyCollection<TKey>

      /// <summary>
      ///   Gets the number of elements contained in the <see cref="T:System.Collections.Generic.ICollection`1" />.
      /// </summary>
      /// <returns>
      ///   The number of elements contained in the <see cref="T:System.Collections.Generic.ICollection`1" />.
      /// </returns>
      public override int Count => Source.KeyMapping.Count;

      /// <summary>
      ///   Gets the key comparer.
      /// </summary>
      /// <value>
      ///   The key comparer.
      /// </value>
      public override IEqualityComparer<TKey> KeyComparer => Source.KeyComparer;

      /// <summary>
      ///   Removes all items from the <see cref="T:System.Collections.Generic.ICollection`1" />.
      /// </summary>
      /// <exception cref="T:System.NotSupportedException">
      ///   The <see cref="T:System.Collections.Generic.ICollection`1" /> is read-only.
      /// </exception>
      public override void Clear() {
        Source.KeyMapping.Clear();
        if (Source.Entries.Next != null)
          Source.Entries.Next.RemoveTo(Source.Entries.GetLastElement());
        Source.LastEntry = Source.Entries;
        Source.LastAccessed = null;
        Source.LastAccessedIndex = -1;
        Source.Count = 0;
      }

      /// <summary>
      ///   Determines whether the <see cref="T:System.Collections.Generic.ICollection`1" /> contains a specific key.
      /// </summary>
      /// <param name="key">The key to locate in the <see cref="T:System.Collections.Generic.ICollection`1" />.</param>
      /// <returns>
      ///   true if <paramref name="key" /> is found in the <see cref="T:System.Collections.Generic.ICollection`1" />; otherwise,
      ///   false.
      /// </returns>
      public override bool Contains(TKey key) {
        // Counts and lookups use KeyMapping, so every key appears once however many values it has.
        return Source.KeyMapping.Keys.Contains(key);
      }

      /// <summary>
      ///   Returns an enumerator that iterates through the collection.
      /// </summary>
      /// <returns>
      ///   A <see cref="T:System.Collections.Generic.IEnumerator`1" /> that can be used to iterate through the collection.
      /// </returns>
      public override IEnumerator<TKey> GetEnumerator() {
        return Source.KeyMapping.Keys.GetEnumerator();
      }

      /// <summary>
      ///   Removes all entries joined to the given key.
      /// </summary>
      /// <param name="key">The key.</param>
      /// <returns>
      ///   <see langword="true" /> if the key exists, <see langword="false" /> otherwise.
      /// </returns>
      public override bool Remove(TKey key) {
        if (!Source.KeyMapping.TryGetValues(key, out EquatableSet<Entry> entries))
          return false;
        // Copied to an array first because RemoveEntry removes each entry from the same set that
        // is being iterated.
        foreach (Entry entry in entries.ToArray()) {
          if (entry == Source.LastEntry)
            Source.LastEntry = entry.Previous;
          // The -1 index clears the position cache, since the positions of the removed entries are
          // not tracked.
          Source.RemoveEntry(-1, entry);
        }
        return true;
      }
      #endregion
    }

    private class OneToManyOrderedEntriesDictionaryItems : IIndexableEnumerable<KeyValuePair<TKey, TValue>> {
      #region Properties
      private OneToManyOrderedEntriesDictionary<TKey, TValue> Source { get; }
      #endregion

      public OneToManyOrderedEntriesDictionaryItems(OneToManyOrderedEntriesDictionary<TKey, TValue> source) {
        Source = source;
      }

      public int Count => Source.Count;

      object IIndexableEnumerable.this[int index] => this[index];

      public KeyValuePair<TKey, TValue> this[int index] {
        get {
          Ensure.IndexInCollection(nameof(index), index, Count);
          // Indexed reads go through GetEntry and so update the cache; reading indices one after
          // another costs one step each instead of a walk from the front.
          return Source.GetEntry(index).Pair;
        }
      }

      public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator() {
        // Reads the list live and lazily, so changing the dictionary during enumeration can skip
        // or repeat entries without raising an error.
        var entry = Source.Entries.Next;
        while (entry != null) {
          yield return entry.Pair;
          entry = entry.Next;
        }
      }

      IEnumerator IEnumerable.GetEnumerator() {
        return GetEnumerator();
      }
    }
    #endregion
  }
}
